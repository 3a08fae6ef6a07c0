Public Class frmAbout

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.llbWeb.Links.Add(0, 15, "www.abc.example")
    End Sub
    Private Sub llbWeb_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llbWeb.LinkClicked
        System.Diagnostics.Process.Start(e.Link.LinkData.ToString())
    End Sub

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' At load, the title is built from frmMain.ProgramName and replaces the designer text.
        Me.Text = "About " & frmMain.ProgramName

    End Sub
End Class
