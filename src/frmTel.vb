''' <summary>
''' A form for editing a phone book of sites. The phone book lives in the clsDataSite passed to the
''' constructor, is loaded from and saved to an XML file named in txtDesPath, and that path is
''' remembered in clsDataINI.PhoneBookPath. Buttons, the Enter key in the path box and the tree's
''' context menu call OpenPhoneBookFile or SavePhoneBookFile, or change Data.Sites directly, and
''' then FillTrvBkm rebuilds the tree from Data.Sites. siteCurrent is set by a tree click and read
''' by the delete item. Status text goes through ShowTssl, and tmrClr blanks it later; Data and
''' DataINI must be set before Load runs.
''' </summary>
Public Class frmTel

    Public Data As clsDataSite
    Private DataINI As clsDataINI
    Private siteCurrent As clsSite

    ''' <summary>
    ''' Turning tmrClr off and on again restarts its interval, so each new message gets the full
    ''' display time before tmrClr_Tick blanks it.
    ''' </summary>
    Public Sub ShowTssl(ByVal strDisplay As String)
        Me.tmrClr.Enabled = False
        Me.ToolStripStatusLabel3.Text = strDisplay
        Me.tmrClr.Enabled = True
    End Sub
    Private Sub FillTrvBkm()
        Cursor.Current = Cursors.WaitCursor
        Me.trvBkm.BeginUpdate()
        Me.trvBkm.Nodes.Clear()
        Dim site As clsSite
        For Each site In Me.Data.Sites
            ' The node key is SiteName, which trvBkm_NodeMouseClick uses to look the site up again
            ' in Data.Sites. The text joins both fields, so site "A" with TelNum "123" shows as "A
            ' : 123".
            Me.trvBkm.Nodes.Add(site.SiteName, site.SiteName & " : " & site.TelNum, 0, 0)
        Next
        Cursor.Current = Cursors.Default
        Me.trvBkm.EndUpdate()
    End Sub

    Private Sub tmrClr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrClr.Tick
        Me.ToolStripStatusLabel3.Text = ""
        ' The timer disables itself, so it fires once for each ShowTssl call.
        Me.tmrClr.Enabled = False
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.spcBkm.Enabled = False
            Me.ofdl1.Filter = "phone book files ( *.xml )|*.xml"
            If Me.ofdl1.ShowDialog() = DialogResult.OK Then
                Me.txtDesPath.Text = Me.ofdl1.FileName
                ' The path is stored before the load is tried, so a chosen file is remembered even
                ' if opening it fails; OpenFile stores the path only on success.
                Me.DataINI.PhoneBookPath = Me.txtDesPath.Text

                Try
                    If Me.Data.OpenPhoneBookFile(Me.ofdl1.FileName) Then
                        Me.FillTrvBkm()
                        MessageBox.Show("Successful Load File Complete.", "Information - " + frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Me.ShowTssl("Successful Load File Complete.")
                    Else
                        ' The tree is refilled on failure too, so it matches whatever Data.Sites
                        ' holds after the failed open.
                        Me.FillTrvBkm()
                        MessageBox.Show("Can't Open File", "Error - " + frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.ShowTssl("Can't Open File")
                    End If
                Catch ex As Exception
                    ' This inner handler reports errors from the load; the outer one covers the
                    ' dialog. Finally re-enables spcBkm in every case.
                    Me.ShowTssl("Error! Sub btnBrowse_Click : " + ex.ToString)
                End Try
            Else
                Me.ShowTssl("Cancel by user")
            End If
        Catch ex As Exception
            Me.ShowTssl("Error! Sub btnBrowse_Click : " + ex.ToString)
        Finally
            Me.spcBkm.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Public Sub New(ByVal clsData1 As clsDataSite, ByVal DataINI1 As clsDataINI)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        Me.Data = clsData1
        Me.DataINI = DataINI1
    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        Me.Cursor = Cursors.WaitCursor
        Me.spcBkm.Enabled = False
        Try
            Me.sfdl1.Filter = "phone book files ( *.xml )|*.xml"
            If Me.sfdl1.ShowDialog() = DialogResult.OK Then
                Me.txtDesPath.Text = Me.sfdl1.FileName
                ' As in btnBrowse_Click, the path is stored before the save result is known.
                Me.DataINI.PhoneBookPath = Me.txtDesPath.Text
                If Me.Data.SavePhoneBookFile(Me.sfdl1.FileName) Then
                    MessageBox.Show("Save File Successfully.", "Information - " + frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.ShowTssl("Save File Successfully.")
                Else
                    MessageBox.Show("Not Successful Save File. Please Try Again.", "Information - " + frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.ShowTssl("Not Successful Save File. Please Try Again.")
                End If
            End If
        Catch ex As Exception
            Me.ShowTssl("Error! Sub btnSave_Click : " + ex.Message)
        Finally
            Me.spcBkm.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub trvBkm_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvBkm.NodeMouseClick
        ' siteCurrent is set on a click with any mouse button, using the node's Name, which is the
        ' SiteName key. The context menu items then act on this site.
        Me.siteCurrent = CType(Me.Data.Sites(e.Node.Name), clsSite)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Selecting the node before showing ctmsBkm highlights the site the menu will act on.
            Me.trvBkm.SelectedNode = e.Node
            Me.ctmsBkm.Show(Control.MousePosition)
        End If
    End Sub

    Private Sub tsmiAddSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAddSite.Click
        Using frmSiteAdd1 As New frmSiteAdd
            If frmSiteAdd1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Me.FillTrvBkm()
            End If
        End Using
    End Sub

    Private Sub tsmiDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDel.Click
        ' This depends on an earlier node click having set siteCurrent; choosing Cancel leaves the
        ' list unchanged.
        If MessageBox.Show("Are you sure to delete " + siteCurrent.SiteName + " site ?", "Delete Site - " + frmMain.ProgramName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' The site is removed by the same SiteName key that FillTrvBkm used for the node.
        Me.Data.Sites.Remove(siteCurrent.SiteName)
        ' Clearing siteCurrent keeps no reference to the removed site.
        Me.siteCurrent = Nothing
        Me.FillTrvBkm()
    End Sub

    Private Sub tsmiClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiClear.Click
        Me.Cursor = Cursors.WaitCursor
        Me.spcBkm.Enabled = False
        If MessageBox.Show("Are you sure to clear List?", "Clear List - " + frmMain.ProgramName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then
            Me.Data.Sites.Clear()
            Me.FillTrvBkm()
        End If
        Me.spcBkm.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' The shared handler ignores sender and e, so passing Nothing is enough.
        Call Me.tsmiAddSite_Click(Nothing, Nothing)
    End Sub

    Private Sub txtDesPath_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDesPath.KeyPress
        ' The typed character's code is compared with Keys.Enter, whose value 13 is the carriage
        ' return that the Enter key sends.
        Dim uKeyAscii As Integer = Asc(e.KeyChar)
        ' An empty path is ignored.
        If uKeyAscii = Keys.Enter Then
            If Me.txtDesPath.Text <> "" Then
                Call OpenFile()
            End If
        End If
    End Sub

    Private Sub OpenFile()
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.spcBkm.Enabled = False
            Try
                ' If the open fails, no message is shown and the stored path stays as it was.
                If Me.Data.OpenPhoneBookFile(Me.txtDesPath.Text) Then
                    Me.DataINI.PhoneBookPath = Me.txtDesPath.Text
                    MessageBox.Show("Successful Load File Complete.", "Information - " + frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                ' The tree is refilled whether or not the load succeeded.
                Me.FillTrvBkm()
            Catch ex As Exception
                Me.ShowTssl("Error! Func OpenFile : " + ex.ToString)
            End Try
        Catch ex As Exception
            Me.ShowTssl("Error! Func OpenFile : " + ex.ToString)
        Finally
            Me.spcBkm.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub frmTel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The remembered path is used only if that file still exists; otherwise the default is
        ' PhoneBook.xml in the application folder. Nothing is loaded here, and the tree shows
        ' whatever Data already holds.
        If My.Computer.FileSystem.FileExists(Me.DataINI.PhoneBookPath) Then
            Me.txtDesPath.Text = Me.DataINI.PhoneBookPath
        Else
            Me.txtDesPath.Text = frmMain.GetAppPath() + "\PhoneBook.xml"
        End If
        Call FillTrvBkm()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Me.Cursor = Cursors.WaitCursor
        Me.spcBkm.Enabled = False
        Try
            ' The save goes to whatever the path box holds, including text typed without pressing
            ' Enter. The path is stored only if the save succeeds.
            If Me.Data.SavePhoneBookFile(Me.txtDesPath.Text) Then
                Me.DataINI.PhoneBookPath = Me.txtDesPath.Text
                MessageBox.Show("Save File Successfully.", "Information - " + frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.ShowTssl("Save File Successfully.")
            Else
                MessageBox.Show("Not Successful Save File. Please Try Again.", "Information - " + frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.ShowTssl("Not Successful Save File. Please Try Again.")
            End If
        Catch ex As Exception
            Me.ShowTssl("Error! Sub btnSave_Click : " + ex.Message)
        Finally
            Me.spcBkm.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class
