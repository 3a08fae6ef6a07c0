' Main window that dials, hangs up or checks a serial modem call by sending AT commands through
' the setup dialog, and lists phone book sites in a combo box. The settings object (dataINI) and
' phone book object (datasite) are created with the form and passed to the phone book and setup
' dialogs, so changes made there show up here. The setup dialog is only built in the Load handler,
' so every handler that uses frmSetup1 depends on Load having run first. Each dial or disconnect
' opens the port, sends its commands, and closes the port in a Finally block. The dial button's
' caption shows the online state and also chooses what the next click does, and settings are saved
' when the window closes.
Imports System.Xml
Public Class frmMain
    Public PathInitialFile As String = ""
    Private InitialFileName As String = "Initial.xml"
    Public ProgramName As String = "ObroLix"

    ''' <summary>
    ''' Values match the call state field of a +CLCC reply. ChkStateModem parses that field into
    ''' this type, so for example a state of 2 is shown as "Dialing", and a number above 5 is shown
    ''' as plain digits.
    ''' </summary>
    Private Enum enmModemState As Byte
        OnLine = 0
        Held = 1
        Dialing = 2
        Alerting = 3
        Incoming_call = 4
        Waiting_call = 5
    End Enum

    Public datasite As New clsDataSite
    Private dataINI As New clsDataINI
    ''' <summary>
    ''' Built with the same datasite and dataINI objects as this form, so phone book edits made in
    ''' that dialog are visible here once RefreshCmbDial runs.
    ''' </summary>
    Private frmTel1 As New frmTel(datasite, dataINI)
    ''' <summary>
    ''' Stays Nothing until frmMain_Load creates it with dataINI.
    ''' </summary>
    Private frmSetup1 As frmSetup
    Private frmAbout1 As New frmAbout

    ''' <summary>
    ''' Arguments are checked before InitializeComponent. An argument whose text before "=" is "/u"
    ''' in any case starts msiexec /x with the product code, with quotes removed so the code stays
    ''' one quoted argument, and then End stops the process without showing the window. An argument
    ''' with no "=" is compared as a whole.
    ''' </summary>
    Public Sub New()
        Dim strArg As String
        Dim arArgs() As String = Environment.GetCommandLineArgs()
        Dim strProductCode As String
        Dim strSystemPath As String
        Dim psiUninstall As ProcessStartInfo
        For Each strArg In arArgs
            If strArg.Split("="c)(0).ToLower = "/u" Then
                strProductCode = strArg.Split("="c)(1)
                strSystemPath = Environment.GetFolderPath(Environment.SpecialFolder.System)
                psiUninstall = New ProcessStartInfo(strSystemPath & "\msiexec.exe", "/x """ & strProductCode.Replace("""", "") & """")
                Process.Start(psiUninstall)
                Me.Close()
                Application.Exit()
                End
            End If
        Next
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The port label is refreshed whatever the dialog returns, because only OK enables dialing but
    ''' the label must show the current port.
    ''' </summary>
    Private Sub btnSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetup.Click
        If frmSetup1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            btnDial.Enabled = True
        End If

        lblComm.Text = dataINI.portUse.Comm.ToString
    End Sub

    Private Sub btnTel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTel.Click
        frmTel1.ShowDialog()
        RefreshCmbDial()
    End Sub

    ''' <summary>
    ''' Entries are written as "name : number". btnDial_Click splits on " : " and ChkStateModem
    ''' splits on ":" to get the number back, so this format must stay in step with both. The saved
    ''' SiteUse is restored only if it still exactly matches an entry.
    ''' </summary>
    Private Sub RefreshCmbDial()
        cmbDial.Items.Clear()
        Dim site As clsSite

        For Each site In datasite.Sites
            With site
                cmbDial.Items.Add(.SiteName & " : " & .TelNum)
            End With
        Next

        If Not dataINI.SiteUse Is Nothing Then
            If cmbDial.Items.Contains(dataINI.SiteUse) Then
                cmbDial.Text = dataINI.SiteUse
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs when "at" got no OK reply, so the modem is assumed to be in data mode with a call up.
    ''' </summary>
    Private Sub ChkStateModem()
        dataINI.portUse.strSendEnd = ""
        ' strSendEnd is cleared so "+++" goes out with no carriage return after it. It is set back
        ' to CR before any AT command. The replies to "+++" are not read.
        frmSetup1.SendCommand("+++", 3000)
        frmSetup1.SendCommand("+++", 3000)
        dataINI.portUse.strSendEnd = ControlChars.Cr
        Dim strResponse As String = frmSetup1.SendCommand("at+clcc", 5000)
        Dim arTmp() As String
        Dim intPos As Integer
        Dim iState As enmModemState
        Dim telNum As String
        Dim strState As String
        Dim arSite() As String
        Dim site As String
        ' Only a reply that ends in CRLF OK CRLF counts as an answer.
        If strResponse.EndsWith(ControlChars.CrLf & "OK" & ControlChars.CrLf) Then
            intPos = strResponse.IndexOf("+CLCC: ")
            ' With no +CLCC line there is no call to report, so the method returns with no
            ' message.
            If intPos = -1 Then
                Exit Sub
            End If
            ' ATO puts the modem back online after the "+++" escape, before the reply is parsed.
            frmSetup1.SendCommand("ATO", 1000)
            ' For a remainder of 1,0,2,0,0,"123",129 the third comma field is 2, giving Dialing,
            ' and the text between the first two quotes gives the number 123.
            telNum = strResponse.Substring(intPos + 7)
            arTmp = telNum.Split(","c)
            iState = Byte.Parse(arTmp(2))
            strState = "Modem status : " & iState.ToString
            intPos = strResponse.IndexOf("""")
            cmbDial.SelectedIndex = -1
            If intPos <> -1 Then
                arTmp = telNum.Split(""""c)
                strState = strState & vbCrLf & "Telephone Number : " & arTmp(1)
                ' Each entry is matched on the trimmed text after its last ":", so a site name
                ' that contains ":" still matches. If several entries match, the last one is
                ' selected.
                For Each site In cmbDial.Items
                    arSite = site.Split(":"c)
                    If arSite(arSite.Length - 1).Trim = arTmp(1) Then
                        cmbDial.Text = site
                    End If
                Next
            End If

            ModemStatus(True)
            MessageBox.Show(strState, "Modem Status - " & ProgramName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)

            Me.WindowState = FormWindowState.Minimized
        Else
            MessageBox.Show("Modem isn't response.", "Status Modem - " & ProgramName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' The button caption works as a state: "Dial Modem" dials and "Disconnect" hangs up.
    ''' ModemStatus switches between these two captions.
    ''' </summary>
    Private Sub btnDial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDial.Click

        If btnDial.Text = "Dial Modem" Then
            pnlBase.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            Try
                If Not frmSetup1.OpenPort() Then
                    MessageBox.Show("Can't open port.", "Dial modem - " & ProgramName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                Dim strTmp As String
                Dim sh As Int16
                Dim StateDial As Boolean = False
                ' The modem gets up to three "at" probes. After an OK reply, each setup step must
                ' also succeed or the sub exits. If no probe gets OK, StateDial stays False and
                ' ChkStateModem checks for a call that is already up.
                For sh = 1 To 3
                    strTmp = frmSetup1.SendCommand("at", 1000)
                    If strTmp.EndsWith(ControlChars.CrLf & "OK" & ControlChars.CrLf) Then
                        If Not frmSetup1.DisableEcho() Then Exit Sub
                        If Not frmSetup1.CheckMFG() Then Exit Sub

                        strTmp = frmSetup1.SendCommand("AT+WIND=0", 1000)
                        If Not strTmp.EndsWith(ControlChars.CrLf & "OK" & ControlChars.CrLf) Then
                            MessageBox.Show("Can not set AT+WIND=0.", "Dial modem - " & ProgramName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If

                        strTmp = frmSetup1.SendCommand("AT&D0", 1000)
                        If strTmp.EndsWith(ControlChars.CrLf & "OK" & ControlChars.CrLf) Then
                            StateDial = True
                            Exit For
                        Else
                            MessageBox.Show("Can not set AT&D0.", "Dial modem - " & ProgramName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                    End If
                Next

                If StateDial Then
                    'dial
                    If cmbDial.Text = "" Then
                        MessageBox.Show("Please select site to dial modem.", "Dial modem - " & ProgramName, _
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    Dim arTmp() As String
                    Dim strDial As String
                    ' The number is the last " : " part, so "Office : 0212345" dials "0212345".
                    arTmp = cmbDial.Text.Split(New String() {" : "}, StringSplitOptions.RemoveEmptyEntries)
                    strDial = arTmp(arTmp.Length - 1)

                    ' Allows up to 30 seconds for the connection. An Exit Sub inside this Try
                    ' still runs Finally, which restores the cursor, closes the port and enables
                    ' the panel again.
                    If frmSetup1.SendCommandConnectModem(strDial, 30000, ControlChars.Cr) Then
                        ModemStatus(True)
                        MessageBox.Show("Modem Online!", "Connection Status - " & ProgramName, _
                                       MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Me.WindowState = FormWindowState.Minimized
                    End If
                ElseIf Not StateDial Then
                    ChkStateModem()
                End If
            Catch Err As Exception
                MessageBox.Show("Error! Sub btnDial_Click : " & Err.Message, "Error! - " & ProgramName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Me.Cursor = Cursors.Default
                frmSetup1.ClosePort()
                pnlBase.Enabled = True
            End Try
        ElseIf btnDial.Text = "DisDial" Then
            btnDial.Text = "Dial Modem"
            pnlBase.Enabled = False
        ElseIf btnDial.Text = "Disconnect" Then
            pnlBase.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            Try
                If Not frmSetup1.OpenPort() Then
                    MessageBox.Show("Can't open port.", "Disconnect modem - " & ProgramName, _
                                   MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If DisconnectModem() Then
                    ModemStatus(False)
                End If
            Catch Err As Exception
                MessageBox.Show("Error! Sub btnDial_Click : " & Err.Message, "Error! - " & ProgramName, _
                                   MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Me.Cursor = Cursors.Default
                frmSetup1.ClosePort()
                pnlBase.Enabled = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' While online, the Setup button is disabled and the caption reads "Disconnect". Update
    ''' repaints the window before the message box or minimize that follows.
    ''' </summary>
    Private Sub ModemStatus(ByVal isOnLine As Boolean)
        If isOnLine Then
            Me.Text = "[Status : ONLine] - ObroLix"
            Me.Icon = My.Resources.icoOnLine
            btnSetup.Enabled = False
            btnDial.Text = "Disconnect"
        Else
            Me.Text = "[Status : OffLine] - ObroLix"
            Me.Icon = My.Resources.icoOffLine
            btnSetup.Enabled = True
            btnDial.Text = "Dial Modem"
        End If
        Me.Update()
    End Sub

    ''' <summary>
    ''' Sends a single "+++" with no trailing CR, then "ath" with CR restored. Returns True only
    ''' when the hang-up reply ends in CRLF OK CRLF, and otherwise keeps the initial False.
    ''' </summary>
    Private Function DisconnectModem() As Boolean
        DisconnectModem = False
        dataINI.portUse.strSendEnd = ""
        frmSetup1.SendCommand("+++", 3000)
        dataINI.portUse.strSendEnd = ControlChars.Cr
        Dim strResponse As String = frmSetup1.SendCommand("ath", 5000)
        If strResponse.EndsWith(ControlChars.CrLf & "OK" & ControlChars.CrLf) Then
            Return True
        Else
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' frmSetup1 is created in both branches, so later handlers can use it. If the saved phone book
    ''' file does not exist, PhoneBook.xml in the program folder is used instead. Dialing is enabled
    ''' only when the phone book opens, or after the setup dialog returns OK when the settings file
    ''' failed to open.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PathInitialFile = GetAppPath() & "\" & InitialFileName

        If dataINI.OpenInitialFile Then
            frmSetup1 = New frmSetup(dataINI)
            lblComm.Text = dataINI.portUse.Comm.ToString

            If Not My.Computer.FileSystem.FileExists(dataINI.PhoneBookPath) Then
                dataINI.PhoneBookPath = GetAppPath() & "\PhoneBook.xml"
            End If

            If datasite.OpenPhoneBookFile(dataINI.PhoneBookPath) Then
                btnDial.Enabled = True
                RefreshCmbDial()
            End If
        Else
            lblComm.Text = "..."
            MessageBox.Show("Can't open Initial File.", "Warning! - " & ProgramName, _
                                  MessageBoxButtons.OK, MessageBoxIcon.Warning)
            frmSetup1 = New frmSetup(dataINI)
            If frmSetup1.ShowDialog = Windows.Forms.DialogResult.OK Then
                btnDial.Enabled = True
            End If

            lblComm.Text = dataINI.portUse.Comm.ToString
        End If
    End Sub

    ''' <summary>
    ''' Returns the folder of the running assembly. Both the settings file and the fallback phone
    ''' book path are built from it.
    ''' </summary>
    Public Shared Function GetAppPath() As String
        GetAppPath = _
            IO.Path.GetDirectoryName( _
            Reflection.Assembly.GetExecutingAssembly.Location)
    End Function

    ''' <summary>
    ''' Settings are saved on every close, including the SiteUse chosen in the combo box.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If Not dataINI.SaveInitialFile() Then
            MessageBox.Show("Can't save initial file.", "Error! - " & ProgramName, _
                           MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' This event fires only when the user picks an entry, so a site selected in code by
    ''' ChkStateModem is not stored as SiteUse.
    ''' </summary>
    Private Sub cmbDial_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDial.SelectionChangeCommitted
        dataINI.SiteUse = cmbDial.Text
    End Sub

    ''' <summary>
    ''' Opens the port only long enough to show whether carrier detect is held, as True or False,
    ''' and then closes it.
    ''' </summary>
    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click
        If Not frmSetup1.OpenPort() Then
            MessageBox.Show("Can't open port.", "Carrier Detect - " & ProgramName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        MessageBox.Show(frmSetup1.SerialPort1.CDHolding.ToString)
        frmSetup1.ClosePort()
    End Sub

    Private Sub btnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbout.Click
        frmAbout1.ShowDialog()
    End Sub
End Class
