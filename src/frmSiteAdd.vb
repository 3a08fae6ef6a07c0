''' <summary>
''' Shows a dialog that takes a site name and telephone number, checks them, and adds a new clsSite
''' to frmMain.datasite.Sites. On each failed check, the add handler shows a warning, usually clears
''' the bad field, and moves focus there. A key filter keeps typed telephone input to digits and
''' backspace. The caller reads DialogResult to learn whether a site was added.
''' </summary>
Public Class frmSiteAdd

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim siteTemp, datasite, datasiteTel As clsSite

        ' The checks run in a fixed order (name present, number present, number format), and each
        ' click reports only the first failure.
        If txtSite.Text = "" Then
            MessageBox.Show("Please insert Site Name.", "Warning ! - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtSite.Focus()
        ElseIf txtTel.Text = "" Then
            MessageBox.Show("Please insert Telephone number.", "Warning ! - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtTel.Focus()
        ElseIf Not (IsNumeric(txtTel.Text) AndAlso txtTel.Text.IndexOf("."c) = -1 AndAlso txtTel.Text.IndexOf("-"c) = -1) Then
            MessageBox.Show("Telephone number is incorrect. Please insert new Telephone number.", "Warning ! - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtTel.Text = ""
            txtTel.Focus()

        Else

            ' Both scans finish before anything is added, so a duplicate name or number leaves
            ' Sites unchanged.
            For Each datasite In frmMain.datasite.Sites
                If datasite.SiteName = txtSite.Text Then
                    MessageBox.Show("Cannot create New Site: A Site with the name you specified already exists. Specify a different Site name.", "Warning ! - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtSite.Text = ""
                    txtSite.Focus()
                    Exit Sub
                End If
            Next
            For Each datasiteTel In frmMain.datasite.Sites
                If datasiteTel.TelNum = txtTel.Text Then
                    MessageBox.Show("Cannot create New Site: A Telephone number you specified already exists. Specify a different Telephone number.", "Warning ! - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtTel.Text = ""
                    txtTel.Focus()
                    Exit Sub
                End If
            Next

            siteTemp = New clsSite(txtSite.Text, txtTel.Text)

            ' The site name is passed as the key, so the uniqueness check above must match how
            ' keys are compared.
            frmMain.datasite.Sites.Add(siteTemp, siteTemp.SiteName)
            ' OK is set only after the site is in the list; a failed check leaves the dialog open
            ' for another try.
            Me.DialogResult = DialogResult.OK
            
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' On a modal form, setting DialogResult closes it, and Cancel tells the caller nothing was
        ' added.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub frmSiteAdd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The program name is appended on each load.
        Me.Text = Me.Text & " - " & frmMain.ProgramName
    End Sub

    Private Sub txtTel_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTel.KeyPress
        Dim key As Integer = Asc(e.KeyChar)

        ' Backspace (code 8) lies outside 48 to 57, so it must be let through before the range
        ' test.
        If key = Keys.Back Then Exit Sub
        ' Only the digits 0 to 9 and backspace get through; any other key becomes Chr(0) and
        ' is dropped.
        If (key < 48 Or key > 57) Then
            e.KeyChar = Chr(0)
        End If
    End Sub

End Class
