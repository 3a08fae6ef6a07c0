' Runs a settings dialog for a serial AT-command module reached over a USB virtual COM port or a
' plain COM port. It lists candidate ports from the Windows registry, tests the module, auto-scans
' its line settings, reads its +IPR, +IFC and +ICF configuration, and writes new settings back.
' Every exchange goes through SendCommand, which writes a command on SerialPort1 and spins with
' Application.DoEvents until the reply terminator arrives or a timer tick flags a quiet-time
' timeout. port holds the module's current settings: DisPlayControl and SetModemConfig change it,
' and the Serial tab is refreshed from it. Callers open SerialPort1 before any SendCommand, and
' the button handlers close it in their Finally blocks, with CheckMFG gating every detection and
' write.
Imports Microsoft.Win32

Public Class frmSetup
    ''' <summary>
    ''' Set True by a Timer1 or tmrTmOut tick. The wait loops in SendCommand and
    ''' SendCommandConnectModem poll it, so each wait resets it to False before starting.
    ''' </summary>
    Private timeOutFlag As Boolean
    ''' <summary>
    ''' Frame-format configs (data bits, parity, stop bits) that ScanBaudRate tries. The constructor
    ''' builds them in the order 8N1, 7N1, 8N2 and so on.
    ''' </summary>
    Private portDaPaSp() As clsPortConfig
    ''' <summary>
    ''' Rate configs tried by ScanBaudRate, which reads only their Device-mode rate.
    ''' </summary>
    Private portBaud() As clsPortConfig
    ''' <summary>
    ''' Settings the module uses now. SendCommand reads its terminators, OpenPort opens with it, and
    ''' btnOK_Click rebinds it to dataINI.portUse after saving.
    ''' </summary>
    Private port As clsPortConfig
    ''' <summary>
    ''' Stored settings passed to the constructor; SaveInitialControl writes the dialog back into
    ''' them.
    ''' </summary>
    Private dataINI As clsDataINI
    Private Sub cmbCon_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCon.SelectedIndexChanged
        ' The tab pages follow the combo index, which is compared with enmTypCon, so the tab order
        ' must match that enum.
        tbcCon.SelectedIndex = cmbCon.SelectedIndex
        ' Only the port list for the connection type now shown is reread from the registry.
        Select Case cmbCon.SelectedIndex
            Case clsDataINI.enmTypCon.USB
                RefreshCmbUSB()
            Case clsDataINI.enmTypCon.Serial
                RefreshCmbSerial()
        End Select
    End Sub

    ''' <summary>
    ''' Fills the Serial tab's port list from HARDWARE\DEVICEMAP\SERIALCOMM, leaving out the USBSER
    ''' driver's entries because the USB tab lists those. Each value holds a name such as "COM3",
    ''' which is shown as "3" after its first three characters are dropped; that is the form
    ''' Byte.Parse reads in OpenPortToScanComm and GetPortCfgFromCTRL.
    ''' </summary>
    Private Sub RefreshCmbSerial()
        Try

            Dim colKeyPortDevice As New Collection
            Dim regKeySerial As RegistryKey = Registry.LocalMachine.OpenSubKey("HARDWARE\\DEVICEMAP\\SERIALCOMM")
            For Each strKey As String In regKeySerial.GetValueNames
                ' Value names are device paths, and ports of the USBSER driver carry
                ' \Device\USBSER in theirs.
                If strKey.Contains("\Device\USBSER") = False Then
                    colKeyPortDevice.Add(strKey)
                End If
            Next
            cmbSrlComm.Items.Clear()
            For Each strValueName As String In colKeyPortDevice
                cmbSrlComm.Items.Add(regKeySerial.GetValue(strValueName).ToString.Substring(3))
            Next
            regKeySerial.Close()
            ' The stored port is preselected only while it is still present; otherwise nothing is
            ' selected.
            If cmbSrlComm.Items.Contains(dataINI.Serial.Comm.ToString) Then
                cmbSrlComm.Text = dataINI.Serial.Comm.ToString
            Else
                cmbSrlComm.SelectedIndex = -1
            End If
        Catch ex As Exception
            ShowTssl("Error! Sub RefreshCmbSerial : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Fills the USB tab with the port names of USB device instances that meet two tests. The
    ''' instance's Mfg value must contain the module maker's name, and its PortName must equal the
    ''' port of some USBSER entry now in SERIALCOMM. Instances whose registry keys remain but whose
    ''' port is no longer listed are left out.
    ''' </summary>
    Public Sub RefreshCmbUSB()

        Try
            Dim regKeyUSBs As RegistryKey
            Dim regKeyPortName As RegistryKey
            Dim regKeyPortNameCheck As RegistryKey
            Dim lPortName As String
            'Refresh  Port is  ZALDEDOR Module
            cmbSelect.Items.Clear()
            Dim colPortZaldedorUSB As New Collection
            Dim colKeyUSB As New Collection
            Dim colKeyPortDevice As New Collection
            ' clsPortConfig.USBkey is the registry key whose subkeys are the device instances
            ' checked here.
            regKeyUSBs = Registry.LocalMachine.OpenSubKey(clsPortConfig.USBkey)
            For Each strSUBkey As String In regKeyUSBs.GetSubKeyNames()
                colKeyUSB.Add(strSUBkey)
            Next
            ' This key stays open because the match loop below reads the SERIALCOMM values through
            ' it again.
            regKeyPortNameCheck = Registry.LocalMachine.OpenSubKey("HARDWARE\\DEVICEMAP\\SERIALCOMM")
            For Each strKey As String In regKeyPortNameCheck.GetValueNames
                If strKey.Contains("\Device\USBSER") Then
                    colKeyPortDevice.Add(strKey)
                End If
            Next
            For Each strKey As String In colKeyUSB
                ' An instance without Mfg, Device Parameters or PortName throws; the empty Catch
                ' skips just that instance.
                Try
                    regKeyPortName = regKeyUSBs.OpenSubKey(strKey)
                    If regKeyPortName.GetValue("Mfg").ToString.Contains("ZALDEDOR") Then
                        regKeyPortName = regKeyPortName.OpenSubKey("Device Parameters")
                        lPortName = regKeyPortName.GetValue("PortName").ToString
                        ' For example, an instance with PortName "COM4" is kept only if some
                        ' USBSER value in SERIALCOMM also reads "COM4".
                        For Each strKeyValueCheck As String In colKeyPortDevice
                            If lPortName = regKeyPortNameCheck.GetValue(strKeyValueCheck).ToString Then
                                colPortZaldedorUSB.Add(strKey)
                            End If
                        Next
                    End If
                Catch ex As Exception

                End Try
            Next

            ' With no match the combo stays empty, and TestUSBPort reports "Module isn't found"
            ' for an empty combo.
            If colPortZaldedorUSB.Count = 0 Then
                ShowTssl("Module can't available")
                Exit Sub
            End If
            ' The second pass reads PortName again for each kept instance. The names are kept
            ' whole, such as "COM4", since TestUSBPort uses them directly as PortName and
            ' SaveInitialControl cuts the number out.
            regKeyUSBs = Registry.LocalMachine.OpenSubKey(clsPortConfig.USBkey)
            For Each strKey As String In colPortZaldedorUSB
                regKeyPortName = regKeyUSBs.OpenSubKey(strKey)
                regKeyPortName = regKeyPortName.OpenSubKey("Device Parameters")
                lPortName = regKeyPortName.GetValue("PortName").ToString
                cmbSelect.Items.Add(lPortName)
            Next
            ' dataINI.USBComm holds the full port name, so it is compared as it is.
            If cmbSelect.Items.Contains(dataINI.USBComm) Then
                cmbSelect.Text = dataINI.USBComm
            Else
                cmbSelect.SelectedIndex = -1
            End If
        Catch ex As Exception
            ShowTssl("Error can't RefreshUSBPort : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Shows a status message that tmrClr clears later. Turning the timer off and on again restarts
    ''' its count, so each new message gets the full interval.
    ''' </summary>
    Public Sub ShowTssl(ByVal strDisplay As String)

        tmrClr.Enabled = False
        ToolStripStatusLabel3.Text = strDisplay
        tmrClr.Enabled = True

    End Sub
    ''' <summary>
    ''' Setting USB first fires cmbCon_SelectedIndexChanged. RefreshInitialControl then sets the
    ''' stored connection type and fills both tabs.
    ''' </summary>
    Private Sub frmSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbCon.SelectedIndex = clsDataINI.enmTypCon.USB
        RefreshInitialControl()
    End Sub

    Private Sub chkAutoBaud_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoBaud.CheckedChanged
        ' Auto-baud shows 8N1, with enum values used as combo indexes, and locks the frame
        ' controls. The baud rate combo keeps its value but is disabled.
        If chkAutoBaud.Checked Then
            cmbDataBit.SelectedIndex = clsPortConfig.enmDataLength._8_Bits
            cmbParity.SelectedIndex = clsPortConfig.enmParity.None
            cmbStopBit.SelectedIndex = clsPortConfig.enmStopBit._1_Bits


            cmbBaudrate.Enabled = False
            cmbDataBit.Enabled = False
            cmbParity.Enabled = False
            cmbStopBit.Enabled = False
        Else
            ' Unchecking only unlocks the controls; the 8N1 values forced while checked stay until
            ' the user changes them.
            cmbBaudrate.Enabled = True
            cmbDataBit.Enabled = True
            cmbParity.Enabled = True
            cmbStopBit.Enabled = True


        End If
    End Sub

    ''' <summary>
    ''' Opens SerialPort1 at intBaudRate with the frame and flow of portDapaSp, taking the port
    ''' number and timeout from the Serial tab. It also writes that Comm and TMOut into portDapaSp,
    ''' so the config passed in is changed. Returns False with a status message when the text won't
    ''' parse or the port won't open.
    ''' </summary>
    Private Function OpenPortToScanComm(ByVal intBaudRate As Integer, ByVal portDapaSp As clsPortConfig) As Boolean
        Try
            ' Closing first lets each scan step reopen the same port with new line settings.
            ClosePort()

            ' The combo shows numbers only, so "3" gives "COM3". An empty selection makes
            ' Byte.Parse throw, which lands in the Catch.
            portDapaSp.Comm = Byte.Parse(Me.cmbSrlComm.Text)
            SerialPort1.PortName = "COM" & portDapaSp.Comm.ToString
            portDapaSp.TMOut = Int16.Parse(Me.txtTMOut.Text)
            Timer1.Interval = portDapaSp.TMOut
            SerialPort1.BaudRate = intBaudRate
            SerialPort1.DataBits = portDapaSp.DataBit(clsPortConfig.enmMode.Device)
            SerialPort1.Parity = portDapaSp.Parity
            SerialPort1.StopBits = portDapaSp.StopBit(clsPortConfig.enmMode.Device)
            ' Flow is read in Direct mode and handed straight to Handshake, so its values follow
            ' IO.Ports.Handshake.
            SerialPort1.Handshake = portDapaSp.Flow(clsPortConfig.enmMode.Direct)
            SerialPort1.RtsEnable = True
            SerialPort1.Open()

            Return True
        Catch ex As Exception
            ShowTssl("Error! Func OpenPortToScanComm : " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Opens SerialPort1 purely from port, ignoring the tab's controls; the Debug tab's send uses
    ''' it.
    ''' </summary>
    Public Function OpenPort() As Boolean

        Try
            With Me
                .ClosePort()
                .SerialPort1.PortName = "COM" & port.Comm.ToString
                .Timer1.Interval = port.TMOut
                .SerialPort1.BaudRate = port.BaudRate(clsPortConfig.enmMode.Device)
                .SerialPort1.DataBits = port.DataBit(clsPortConfig.enmMode.Device)
                .SerialPort1.Parity = port.Parity
                .SerialPort1.StopBits = port.StopBit(clsPortConfig.enmMode.Device)
                .SerialPort1.Handshake = port.Flow(clsPortConfig.enmMode.Direct)
                .SerialPort1.RtsEnable = True
                .SerialPort1.Open()
            End With
            Return True
        Catch ex As Exception
            ShowTssl("Error! Func OpenPort : " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Opens at the config's own Device-mode rate and sends "at" once. The reply is not checked, so
    ''' True means only that the port opened. On failure it shows a message box and a status
    ''' message.
    ''' </summary>
    Private Function OpenSerialPort(ByVal clsPortCFG As clsPortConfig) As Boolean
        If OpenPortToScanComm(clsPortCFG.BaudRate(clsPortConfig.enmMode.Device), clsPortCFG) = False Then
            MessageBox.Show("Can not open port.", "Information - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ShowTssl("Can't Open port")
            Return False
        End If
        SendCommand("at")

        Return True

    End Function
    ''' <summary>
    ''' Puts port's Control-mode values, which are combo indexes, into the Serial tab. chkAutoBaud
    ''' is set last; when that turns it on, its handler overwrites the frame combos with 8N1.
    ''' </summary>
    Private Sub RefreshCTRLfromPortcurrent()

        With port
            txtTMOut.Text = .TMOut.ToString
            cmbBaudrate.SelectedIndex = .BaudRate(clsPortConfig.enmMode.Control)
            cmbDataBit.SelectedIndex = .DataBit(clsPortConfig.enmMode.Control)
            cmbParity.SelectedIndex = .Parity
            cmbStopBit.SelectedIndex = .StopBit(clsPortConfig.enmMode.Control)
            cmbFlow.SelectedIndex = .Flow(clsPortConfig.enmMode.Control)
            chkAutoBaud.Checked = .isAutoBaudRate
        End With

    End Sub
    ''' <summary>
    ''' Checks the module on the chosen USB port at a fixed 115200 8N1 with no handshake. It tries
    ''' "at" up to three times with a 1000 ms quiet timeout and then runs CheckMFG. Finally closes
    ''' the port and undoes what btnTest_Click disabled, even after the early exits inside the Try.
    ''' </summary>
    Private Sub TestUSBPort()
        Try
            If cmbSelect.Items.Count = 0 Then
                MessageBox.Show("Module isn't found.", "Test USB Port - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Dim strCmd As String
            Dim strReadBack As String
            Dim strPortSet As String = cmbSelect.Text
            ClosePort()
            SerialPort1.PortName = strPortSet
            SerialPort1.BaudRate = 115200
            SerialPort1.DataBits = 8
            SerialPort1.Parity = IO.Ports.Parity.None
            SerialPort1.StopBits = IO.Ports.StopBits.One
            SerialPort1.Handshake = IO.Ports.Handshake.None
            SerialPort1.RtsEnable = True

            Try
                SerialPort1.Open()
            Catch ex As Exception
                MessageBox.Show("Can not Open Port.", "Test USB Port - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ShowTssl("Can't Open Port.")
                Exit Sub
            End Try
            For i As Int16 = 1 To 3
                strCmd = "at"
                strReadBack = SendCommand(strCmd, 1000)

                ' A reply counts only when it ends in the final result code CRLF OK CRLF.
                If strReadBack.EndsWith(vbCrLf & "OK" & vbCrLf) Then
                    If Not CheckMFG() Then
                        Exit Sub
                    End If
                    MessageBox.Show("Module detected.", "Test Module Succeed - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ShowTssl("Module detected.")
                    Exit Sub
                End If
            Next
            MessageBox.Show("Module isn't found.", "Test Module Succeed - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ShowTssl("Error! Sub TestUSBPort : " & ex.Message)
        Finally
            ClosePort()
            pnlBase.Enabled = True
            Me.Cursor = Cursors.Default
        End Try


    End Sub
    ''' <summary>
    ''' Searches for line settings at which the module answers "at", and leaves SerialPort1 open at
    ''' the first that works so ReadCnf can read through it. The search runs three passes:
    ''' portBaud(0) with the first frame, then each frame against the table rates, then 2400 down to
    ''' 300 against the first two frames. Between tries, DoEvents lets a second click on btnScan set
    ''' its text back to "Auto Scan", which ends the scan.
    ''' </summary>
    Private Function ScanBaudRate() As Boolean

        Dim intDataBaud(3) As Integer
        Dim intDataBit() As Integer = {7, 8}
        Dim strPressAbortScan As String = "scan abort by user"
        ToolStripStatusLabel3.Text = "Scanning  BoundRade  Please Wait"
        intDataBaud(0) = 2400
        intDataBaud(1) = 1200
        intDataBaud(2) = 600
        intDataBaud(3) = 300
        Dim strCmd As String
        Dim strReadBack As String

        '1st Scan compared flow

        If OpenPortToScanComm(portBaud(0)(clsPortConfig.enmMode.Device), portDaPaSp(0)) = False Then
            ' The first pass uses the table's first rate with 8N1 and up to three tries of 1000 ms
            ' each.
            ShowTssl("Can't Open port")
            Return False
        End If

        For i As Int16 = 1 To 3
            strCmd = "at"
            strReadBack = SendCommand(strCmd, 1000)
            Application.DoEvents()

            ' The button text is the abort flag. btnScan_Click sets it back to "Auto Scan" when
            ' clicked during the scan.
            If Me.btnScan.Text = "Auto Scan" Then
                ClosePort()
                MessageBox.Show(strPressAbortScan, "Scan Module - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ShowTssl(strPressAbortScan)
                Return False
            End If

            ' Success returns with the port still open; btnScan_Click closes it after ReadCnf.
            If strReadBack.EndsWith(vbCrLf & "OK" & vbCrLf) Then
                Return True
            End If
        Next

        'Continue search from 1st again
        For intPort As Byte = 0 To portDaPaSp.Length - 1
            ' This pass waits only 200 ms per try, which keeps the many rate and frame
            ' combinations quick.
            For intIndBaud As Byte = 0 To portDaPaSp(intPort).arrBaudrate.Length - 1
                If OpenPortToScanComm(portBaud(intIndBaud)(clsPortConfig.enmMode.Device), portDaPaSp(intPort)) = False Then
                    ShowTssl("Can't Open port")
                    Return False
                End If
                ToolStripStatusLabel3.Text = "Scan :  BaudRate = " & portBaud(intIndBaud)(clsPortConfig.enmMode.Device).ToString & " , Data = " & portDaPaSp(intPort).DataBit(clsPortConfig.enmMode.Device).ToString & " , Parity = " & portDaPaSp(intPort).Parity.ToString & " , StopBit = " & portDaPaSp(intPort).StopBit(clsPortConfig.enmMode.Device).ToString
                strCmd = "at"
                strReadBack = SendCommand(strCmd, 200)
                Application.DoEvents()

                If Me.btnScan.Text = "Auto Scan" Then
                    ClosePort()
                    MessageBox.Show(strPressAbortScan, "Scan Module - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ShowTssl(strPressAbortScan)
                    Return False
                End If
                If strReadBack.EndsWith(vbCrLf & "OK" & vbCrLf) Then
                    Return True
                End If
            Next
        Next
        'Continue search from 1st again
        For iBaudrate As Integer = 0 To intDataBaud.Length - 1
            ' The last pass covers rates outside the tables: four slow rates times the first two
            ' frames, 8N1 and 7N1, gives eight tries of 500 ms each.
            For intPort As Integer = 0 To intDataBit.Length - 1
                If OpenPortToScanComm(intDataBaud(iBaudrate), portDaPaSp(intPort)) = False Then
                    ShowTssl("Can't Open port")
                    Return False
                End If
                ToolStripStatusLabel3.Text = "Scan :  BaudRate = " & intDataBaud(iBaudrate) & " , Data = " & portDaPaSp(intPort).DataBit(clsPortConfig.enmMode.Device).ToString & " , Parity = " & portDaPaSp(intPort).Parity.ToString & " , StopBit = " & portDaPaSp(intPort).StopBit(clsPortConfig.enmMode.Device).ToString
                strCmd = "at"
                strReadBack = SendCommand(strCmd, 500)
                Application.DoEvents()

                If Me.btnScan.Text = "Auto Scan" Then
                    ClosePort()
                    MessageBox.Show(strPressAbortScan, "Scan Module - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ShowTssl(strPressAbortScan)
                    Return False
                End If
                If strReadBack.EndsWith(vbCrLf & "OK" & vbCrLf) Then
                    Return True
                End If
            Next
        Next

        ' Reached only when no pass got an OK. The port stays open from the last try until the
        ' caller's Finally closes it.
        MessageBox.Show("Module isn't found.", "Scan Module - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        ShowTssl("Module isn't found.")
        Return False

    End Function
    ''' <summary>
    ''' Closes SerialPort1 if it is open. When the first close throws it tries once more and ignores
    ''' any second error; on a port already closed it does nothing.
    ''' </summary>
    Public Sub ClosePort()
        Try
            If SerialPort1.IsOpen Then SerialPort1.Close()
        Catch ex As Exception
            Try
                If SerialPort1.IsOpen Then SerialPort1.Close()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Reads the module's rate, flow control and frame format with at+ipr?, at+ifc? and at+icf? on
    ''' the already open port, then hands the three values to DisPlayControl. A query whose reply
    ''' lacks the final OK returns False with a status message.
    ''' </summary>
    Public Function ReadCnf() As Boolean

        Dim strReadBack As String
        Dim strReadBackIPR As String
        Dim strReadBackIFC As String
        Dim strReadBackICF As String

        Dim strCmd As String = "at+ipr?"
        Dim byteDataIPR() As Byte
        Dim byteDataIFC() As Byte
        Dim byteDataICF() As Byte
        strReadBack = SendCommand(strCmd, 1000)

        If strReadBack.EndsWith(vbCrLf & "OK" & vbCrLf) Then
            ' The trailing "\r\n\r\nOK\r\n" is 8 characters. For example, "\r\n+IPR:
            ' 9600\r\n\r\nOK\r\n" becomes "\r\n+IPR: 9600", and cutting after "+IPR: " leaves
            ' "9600".
            strReadBack = strReadBack.Substring(0, Len(strReadBack) - 8)
            ' The bytes spell the reply prefix "+IPR: " in ASCII; the value starts right after its
            ' six characters.
            byteDataIPR = New Byte() {Asc("+"), Asc("I"), Asc("P"), Asc("R"), Asc(":"), Asc(" ")}
            strReadBackIPR = strReadBack.Substring(strReadBack.IndexOf(System.Text.Encoding.ASCII.GetString(byteDataIPR)) + byteDataIPR.Length)
        Else
            ShowTssl("Error! Func ReadCnf : Can't Read IPR.")
            Return False
        End If

        strCmd = "at+ifc?"
        strReadBack = SendCommand(strCmd, 1000)

        If strReadBack.EndsWith(vbCrLf & "OK" & vbCrLf) Then
            strReadBack = strReadBack.Substring(0, Len(strReadBack) - 8)
            ' The same cut as for +IPR applies. +IFC gives two numbers, such as "2,2".
            byteDataIFC = New Byte() {Asc("+"), Asc("I"), Asc("F"), Asc("C"), Asc(":"), Asc(" ")}
            strReadBackIFC = strReadBack.Substring(strReadBack.IndexOf(System.Text.Encoding.ASCII.GetString(byteDataIFC)) + byteDataIFC.Length)
        Else
            ShowTssl("Error! Func ReadCnf : Can't Read IFC.")
            Return False
        End If

        strCmd = "at+icf?"
        strReadBack = SendCommand(strCmd, 1000)

        If strReadBack.EndsWith(vbCrLf & "OK" & vbCrLf) Then
            strReadBack = strReadBack.Substring(0, Len(strReadBack) - 8)
            ' +ICF gives the format number and, for parity formats, the parity, such as "5,1".
            byteDataICF = New Byte() {Asc("+"), Asc("I"), Asc("C"), Asc("F"), Asc(":"), Asc(" ")}
            strReadBackICF = strReadBack.Substring(strReadBack.IndexOf(System.Text.Encoding.ASCII.GetString(byteDataICF)) + byteDataICF.Length)
        Else
            ShowTssl("Error! Func ReadCnf : Can't Read ICF.")
            Return False
        End If

        ' DisPlayControl parses, checks and applies all three values, and its result is returned
        ' as is.
        If DisPlayControl(strReadBackIPR, strReadBackIFC, strReadBackICF) Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Toggles the auto scan. A first click runs ScanBaudRate, CheckMFG and ReadCnf in turn. A
    ''' click during the scan is handled inside the scan's DoEvents and only sets the text back,
    ''' which the scan reads as abort.
    ''' </summary>
    Private Sub btnScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScan.Click

        If btnScan.Text = "Auto Scan" Then

            Me.Cursor = Cursors.WaitCursor
            btnScan.Text = "Stop AutoScan"
            Try
                If ScanBaudRate() Then
                    ' Exit Sub still runs Finally, so the port closes and the button resets.
                    If Not CheckMFG() Then
                        Exit Sub
                    End If
                    ' The button is disabled while the configuration is read, so no click lands
                    ' during ReadCnf.
                    btnScan.Enabled = False
                    If ReadCnf() Then
                        MessageBox.Show("Scan succeed. Module detected", "Status - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show("Module can not read config.", "Status - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("Error! Sub btnScan_Click(): " & ex.Message, "Status - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ShowTssl("Error! Sub btnScan_Click : " & ex.ToString)
            Finally
                ' Closes the port that the scan left open, whatever the outcome.
                ClosePort()
                btnScan.Text = "Auto Scan"
                btnScan.Enabled = True
                Me.Cursor = Cursors.Default
            End Try
        ElseIf btnScan.Text = "Stop AutoScan" Then
            btnScan.Text = "Auto Scan"
        End If

    End Sub


    ''' <summary>
    ''' One-shot: clears the status text once and stops itself.
    ''' </summary>
    Private Sub tmrClr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrClr.Tick

        ToolStripStatusLabel3.Text = ""
        tmrClr.Enabled = False

    End Sub

    ''' <summary>
    ''' Ends the current SendCommand wait.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        timeOutFlag = True
    End Sub

    ''' <summary>
    ''' Writes strOut plus port.strSendEnd on the open port and collects the reply. It stops when
    ''' the reply ends with port.strReadEnd or when nothing arrives for the timeout: intTmOut ms, or
    ''' the Serial tab's value when intTmOut is -1. Both sides of the exchange are logged in txtRead
    ''' and the status bar. Returns all text received, or "" when the port is closed, so callers'
    ''' EndsWith checks then fail.
    ''' </summary>
    Public Function SendCommand(ByVal strOut As String, Optional ByVal intTmOut As Integer = -1) As String
        Dim strReturn As String = ""
        Dim strRead As String = ""

        If SerialPort1.IsOpen Then
            ' Drops stale input so the reply holds only what follows this command.
            strRead = If(SerialPort1.BytesToRead > 0, SerialPort1.ReadExisting(), "")
            SerialPort1.Write(strOut & port.strSendEnd)
            ' From here strRead only holds text for the status bar, cut at 100 characters.
            If strOut.Length > 100 Then
                strRead = strOut.Substring(0, 100)
            Else
                strRead = strOut
            End If

            txtRead.Text = txtRead.Text & vbCrLf & "(" & Format(Now, "HH:mm:ss") & ")  << " & strOut
            ToolStripStatusLabel3.Text = "Send(" & strRead & ") => "
            If intTmOut <> -1 Then
                Timer1.Interval = intTmOut
            Else
                Timer1.Interval = Integer.Parse(txtTMOut.Text)
            End If
            timeOutFlag = False
            Timer1.Enabled = True
            ' The timer runs only while polls come back empty. A chunk of data stops it, and the
            ' next empty poll starts it again from zero, so the timeout counts quiet time after
            ' the last data, not total time. For example, with 1000 ms a reply arriving in pieces
            ' 300 ms apart keeps being read.
            While Not timeOutFlag
                strRead = If(SerialPort1.BytesToRead > 0, SerialPort1.ReadExisting(), "")
                strReturn = strReturn & strRead
                If strRead = "" Then
                    Timer1.Enabled = True
                Else
                    Timer1.Enabled = False
                End If

                ' With an empty strReadEnd, the loop always runs until the quiet timeout.
                If Not port.strReadEnd = "" Then
                    If strReturn.EndsWith(port.strReadEnd) Then
                        Exit While
                    End If
                End If
                ' DoEvents lets Timer1's tick, button clicks and repaints run, so the form stays
                ' live and its handlers can be re-entered during the wait.
                Application.DoEvents()
            End While
            Timer1.Enabled = False
            ' The status reports a timeout even if some text came in before it.
            If timeOutFlag Then
                ToolStripStatusLabel3.Text = ToolStripStatusLabel3.Text & "Receive(Time Out or Not Response) "
            Else
                If strReturn.Length < 100 Then
                    ToolStripStatusLabel3.Text = ToolStripStatusLabel3.Text & "Recieve(" & strReturn & ") "
                Else
                    ToolStripStatusLabel3.Text = ToolStripStatusLabel3.Text & "Recieve(" & strReturn.Substring(0, 100) & "...) "
                End If
            End If
            txtRead.Text = txtRead.Text & vbCrLf & "(" & Format(Now, "HH:mm:ss") & ")  >> " & strReturn
            ' Keeps the log scrolled to the newest line.
            txtRead.SelectionStart = Len(txtRead.Text)
            txtRead.ScrollToCaret()
        Else
            ShowTssl("Device port not open")
        End If
        Return strReturn
    End Function
    ''' <summary>
    ''' Waits intTimeDelay_mS while pumping messages. tmrDelayConnect_Tick sets Tag to "False",
    ''' which ends the loop.
    ''' </summary>
    Public Sub Delay(ByVal intTimeDelay_mS As Integer)
        tmrDelayConnect.Interval = intTimeDelay_mS
        tmrDelayConnect.Tag = "True"
        tmrDelayConnect.Enabled = True
        While tmrDelayConnect.Tag <> "False"
            Application.DoEvents()
        End While
    End Sub

    Private Function RefreshInitialControl() As Boolean
        Try
            'Refresh TypeCon
            Me.cmbCon.SelectedIndex = Me.dataINI.TypCon

            'Refresh Serial
            With Me.dataINI.Serial

                ' The timeout and combo indexes come from the Control-mode values of the stored
                ' Serial config. chkAutoBaud is set after the frame combos, so a stored auto-baud
                ' shows 8N1 there.
                Me.txtTMOut.Text = .TMOut.ToString
                Me.cmbBaudrate.SelectedIndex = .BaudRate(clsPortConfig.enmMode.Control)

                Me.cmbDataBit.SelectedIndex = .DataBit(clsPortConfig.enmMode.Control)
                Me.cmbParity.SelectedIndex = .Parity
                Me.cmbStopBit.SelectedIndex = .StopBit(clsPortConfig.enmMode.Control)
                Me.cmbFlow.SelectedIndex = .Flow(clsPortConfig.enmMode.Control)

                Me.chkAutoBaud.Checked = .isAutoBaudRate
                ' Both port lists are filled here whatever the connection type, since cmbCon's
                ' change handler refreshed only the one shown.
                RefreshCmbSerial()
            End With

            'Refresh USB
            RefreshCmbUSB()

            Return True
        Catch ex As Exception
            ShowTssl("Error! Func RefreshInitialControl : " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends ATE0 so the module stops echoing commands. Returns False, after a message box, unless
    ''' the reply ends in OK.
    ''' </summary>
    Public Function DisableEcho() As Boolean

        Dim strCmd As String = "ATE0"
        Dim strReadBack As String
        strReadBack = SendCommand(strCmd, 1000)
        If strReadBack.EndsWith(vbCrLf & "OK" & vbCrLf) = False Then
            MessageBox.Show("Can not set Disable Echo Mode.", "Dial modem - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Writes the Serial tab's settings to the module. It opens the port at the settings in port,
    ''' which the module uses now, turns echo off, checks the maker, then runs SetModemConfig.
    ''' Finally closes the port and shows port in the tab; port holds the new settings only if every
    ''' write got OK.
    ''' </summary>
    Private Sub btnSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSet.Click
        Dim portCTRL As clsPortConfig
        pnlBase.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Try
            ' The target settings come from the tab. The port opens at port's settings, and
            ' OpenPortToScanComm writes the tab's port number and timeout into port.
            portCTRL = GetPortCfgFromCTRL()
            If OpenSerialPort(port) = False Then
                Exit Sub
            End If

            If Not DisableEcho() Then
                Exit Sub
            End If

            ' Exit Sub still runs Finally, which closes the port and restores the panel.
            If Not CheckMFG() Then
                Exit Sub
            End If

            If SetModemConfig(portCTRL) Then
                MessageBox.Show("Write Config Successful.", "Write Config - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                ShowTssl("Write Config Successful.")
            End If

        Catch ex As Exception
            ShowTssl("Error! sub btnSet_Click : " & ex.Message)
        Finally
            ClosePort()
            RefreshCTRLfromPortcurrent()
            pnlBase.Enabled = True
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Ends Delay's wait and stops the timer.
    ''' </summary>
    Private Sub tmrDelayConnect_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrDelayConnect.Tick
        tmrDelayConnect.Tag = "False"
        tmrDelayConnect.Enabled = False
    End Sub
    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        txtRead.Text = ""
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        ' The Debug tab talks to the module at the stored settings; the port stays open for it.
        If Not SerialPort1.IsOpen Then OpenPort()
        SendCommand(txtSend.Text)
    End Sub

    ''' <summary>
    ''' KeyChar 13 equals the value of Keys.Enter, so pressing Enter sends the line.
    ''' </summary>
    Private Sub txtSend_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSend.KeyPress
        Select Case Asc(e.KeyChar)
            Case Keys.Enter
                btnSend_Click(Nothing, Nothing)
        End Select

    End Sub

    Private Sub txtSend_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSend.KeyUp
        Select Case (e.KeyCode)
            Case Keys.Enter
                ' The box is cleared on key up, after KeyPress has already sent the text.
                txtSend.Clear()
        End Select
    End Sub
    ''' <summary>
    ''' Opens the port from the Serial tab's settings and tries "at" up to three times with 1000 ms
    ''' each, then runs CheckMFG. Finally closes the port and undoes what btnTest_Click disabled.
    ''' </summary>
    Private Sub TestSerialPort()
        Try
            Dim strCmd As String
            Dim strReadBack As String
            If Not OpenSerialPort(GetPortCfgFromCTRL()) Then
                Exit Sub
            End If

            For i As Int16 = 1 To 3
                strCmd = "at"
                strReadBack = SendCommand(strCmd, 1000)
                If strReadBack.EndsWith(vbCrLf & "OK" & vbCrLf) Then
                    If Not CheckMFG() Then
                        Exit Sub
                    End If
                    MessageBox.Show("Module detected.", "Test Module Succeed - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ShowTssl("Module detected.")
                    Exit Sub
                End If
            Next
            MessageBox.Show("Module isn't found.", "Test Module Succeed - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ShowTssl("Module isn't found.")
        Catch ex As Exception
            ShowTssl("Error! sub btnWriteCfg_Click : " & ex.Message)
        Finally
            ClosePort()
            Me.pnlBase.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Confirms the module is the expected maker's product by reading GPIO19 to GPIO22 with AT+WIOR
    ''' and requiring 0, 1, 0, 1 in that order. A wrong value or an ERROR reply gives the
    ''' not-supported message. A reply without OK or without "+WIOR: " gives the can't-check
    ''' message. Each of these cases returns False after a message box.
    ''' </summary>
    Public Function CheckMFG() As Boolean
        Dim strCmd As String
        Dim strReadBack As String
        Try

            strCmd = "AT+WIOR=""GPIO"
            For gpionumber As Integer = 19 To 22
                ' For example, the command sent for pin 20 is AT+WIOR="GPIO20".
                strReadBack = SendCommand(strCmd & gpionumber.ToString & """", 1000)
                If strReadBack.EndsWith(vbCrLf & "OK" & vbCrLf) Then
                    Dim btReadBack As Byte
                    Dim intPosition As Integer

                    intPosition = strReadBack.IndexOf("+WIOR: ")
                    If intPosition = -1 Then
                        MessageBox.Show("Can not check manufacturer.", "Check Product - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    Else
                        ' Skips the 7 characters of "+WIOR: " and reads one digit, so "+WIOR: 1"
                        ' gives 1. A non-digit throws and lands in the Catch.
                        intPosition = intPosition + 7
                        btReadBack = Byte.Parse(strReadBack.Substring(intPosition, 1))
                        Select Case gpionumber
                            Case 19, 21
                                If btReadBack <> 0 Then
                                    MessageBox.Show("This Module isn't ZALDEDOR Product." & vbCrLf & "This Software support ZALDEDOR Product Only!", "Check Product - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Return False
                                End If
                            Case 20, 22
                                If btReadBack <> 1 Then
                                    MessageBox.Show("This Module isn't ZALDEDOR Product." & vbCrLf & "This Software support ZALDEDOR Product Only!", "Check Product - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Return False
                                End If
                        End Select
                    End If
                ElseIf strReadBack.Contains("ERROR") Then
                    MessageBox.Show("This Module isn't ZALDEDOR Product." & vbCrLf & "This Software support ZALDEDOR Product Only!", "Check Product - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                Else
                    MessageBox.Show("Can not check manufacturer.", "Check Product - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
            Next
            Return True
        Catch
            MessageBox.Show("Error! Func CheckMFG", "Error! - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Disables the panel and shows the wait cursor; the chosen test routine's Finally restores
    ''' both.
    ''' </summary>
    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        pnlBase.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Select Case cmbCon.SelectedIndex
            Case clsDataINI.enmTypCon.USB
                TestUSBPort()
            Case clsDataINI.enmTypCon.Serial
                TestSerialPort()
        End Select
    End Sub

    ''' <summary>
    ''' Copies the dialog into dataINI and saves the file. If only the file save fails, the user is
    ''' warned but the dialog still closes with OK.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            If Not SaveInitialControl() Then
                MessageBox.Show("Can't save initial control.", "Error! - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.DialogResult = DialogResult.Cancel
                Exit Sub
            End If
            If Not dataINI.SaveInitialFile Then
                MessageBox.Show("Can't save initial file.", "Error! - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' Keeps port pointing at the config the rest of the program uses.
            port = dataINI.portUse
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            Me.DialogResult = DialogResult.Cancel
        End Try

    End Sub

    ''' <summary>
    ''' Dials TelNum with atd on the open port, but only after AT+CPIN? reports READY, then waits up
    ''' to TmOut ms of quiet time for a result. CONNECT returns True. OK, NO CARRIER, BUSY, NO
    ''' ANSWER, a timeout, or frmMain's dial button text turning back to "Dial Modem" sends ath and
    ''' returns False.
    ''' </summary>
    Public Function SendCommandConnectModem(ByVal TelNum As String, ByVal TmOut As Integer, Optional ByVal strSendEnd As String = vbCr) As Boolean

        Dim strCmd As String
        strCmd = "atd" & TelNum
        Dim strReadBack As String = ""
        Dim strRead As String = ""

        If SerialPort1.IsOpen Then
            Try
                Dim strRespons() As String
                'AT+CPIN?
                strReadBack = SendCommand("AT+CPIN?")
                If strReadBack.Contains("READY") = False Then
                    MessageBox.Show("SIM isn't Ready. Please check your SIM Card.", "Connection Status - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
                ' After each poll the reply is checked against these responses in this order, and
                ' the first one it contains decides.
                strRespons = New String() {"OK", "CONNECT", "NO CARRIER", "BUSY", "NO ANSWER"}
                strRead = If(SerialPort1.BytesToRead > 0, SerialPort1.ReadExisting(), "")
                ' The dial command is written directly, ended with strSendEnd (CR by default)
                ' instead of port.strSendEnd, and waited for here rather than in SendCommand.
                SerialPort1.Write(strCmd & strSendEnd)
                If strCmd.Length > 100 Then
                    strRead = strCmd.Substring(0, 100)
                Else
                    strRead = strCmd
                End If
                strReadBack = ""
                ToolStripStatusLabel3.Text = "Send(" & strRead & ") => "
                tmrTmOut.Interval = TmOut
                timeOutFlag = False
                tmrTmOut.Enabled = True
                ' frmMain's button becomes the abort control. Its panel is enabled so it can be
                ' clicked, and the loop ends once the button's text reads "Dial Modem" again.
                frmMain.btnDial.Text = "DisDial"
                frmMain.pnlBase.Enabled = True
                While timeOutFlag = False AndAlso frmMain.btnDial.Text <> "Dial Modem"
                    strRead = If(SerialPort1.BytesToRead > 0, SerialPort1.ReadExisting(), "")
                    strReadBack = strReadBack & strRead

                    ' The same quiet-time timeout as in SendCommand, run on tmrTmOut.
                    If strRead = "" Then
                        tmrTmOut.Enabled = True
                    Else
                        tmrTmOut.Enabled = False
                    End If
                    For Each strResponse As String In strRespons
                        If strReadBack.Contains(strResponse) Then
                            If strResponse = "CONNECT" Then
                                Return True
                            Else
                                ' Hangs up before reporting the failure together with the reply
                                ' text.
                                SendCommand("ath", 300)
                                Dim strMsg As String
                                strMsg = "Dial modem fail." & vbCrLf & "Modem : " & strReadBack
                                MessageBox.Show(strMsg, "Connection Status - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Return False
                            End If
                        End If
                    Next
                    Application.DoEvents()
                End While
                If frmMain.btnDial.Text = "Dial Modem" Then
                    SendCommand("ath", 300)
                    MessageBox.Show("Dial modem fail." & vbCrLf & "Abort by user", "Connection Status - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf timeOutFlag = True Then
                    SendCommand("ath", 300)
                    Dim strMsg As String
                    strMsg = "Dial modem fail." & vbCrLf & "Dialling TimeOut"
                    MessageBox.Show(strMsg, "Connection Status - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return False

            Catch ex As Exception
                ShowTssl("Error! Func SendCommandConnectModem: " & ex.Message)
                Return False
            Finally
                ' Runs on every exit, the True return included, resetting frmMain's button text
                ' and disabling its panel.
                frmMain.pnlBase.Enabled = False
                frmMain.btnDial.Text = "Dial Modem"
                tmrTmOut.Enabled = False
            End Try


        Else
            ShowTssl("Device port not open")
            Return False
        End If

    End Function


    ''' <summary>
    ''' Ends the dial wait.
    ''' </summary>
    Private Sub tmrTmOut_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTmOut.Tick
        timeOutFlag = True
    End Sub
    ''' <summary>
    ''' port is the same object as dataINI.portUse, so frmMain's changes to its strSendEnd reach
    ''' SendCommand. The scan tables hold one config per rate, fastest first, and one per frame
    ''' format that the module takes.
    ''' </summary>
    Public Sub New(ByVal dataINI1 As clsDataINI)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        dataINI = dataINI1
        port = dataINI.portUse

        ' One rate config is built per enmBaudRate member.
        Dim intRates As Integer = [Enum].GetValues(GetType(clsPortConfig.enmBaudRate)).Length
        ReDim portBaud(intRates - 1)
        For i As Integer = 0 To intRates - 1
            portBaud(i) = New clsPortConfig
            ' For example, if the enum has 8 members, portBaud(0) gets value 7 and portBaud(7)
            ' gets value 0, reversing the enum order.
            portBaud(i)(clsPortConfig.enmMode.Direct) = intRates - 1 - i
        Next

        ' Data bits, parity and stop bits; 8N1 and 7N1 first, as ScanBaudRate's last pass takes
        ' the first two.
        Dim strFormats() As String = {"8N1", "7N1", "8N2", "7N2", "8O1", "7O1", "8E1", "7E1"}
        ReDim portDaPaSp(strFormats.Length - 1)
        For i As Integer = 0 To strFormats.Length - 1
            portDaPaSp(i) = New clsPortConfig
            ' For example, "7E1" gives 7 data bits, "NOE".IndexOf("E") = 2 and 1 stop bit. N, O
            ' and E give 0, 1 and 2, the IO.Ports.Parity values for None, Odd and Even.
            portDaPaSp(i).DataBit(clsPortConfig.enmMode.Device) = Integer.Parse(strFormats(i).Substring(0, 1))
            portDaPaSp(i).Parity = "NOE".IndexOf(strFormats(i)(1))
            portDaPaSp(i).StopBit(clsPortConfig.enmMode.Device) = Integer.Parse(strFormats(i).Substring(2))
        Next
    End Sub

    ''' <summary>
    ''' The Serial tab as a new config. Combo indexes are Control-mode values.
    ''' </summary>
    Private Function GetPortCfgFromCTRL() As clsPortConfig
        Dim portCTRL As New clsPortConfig
        With portCTRL
            ' Integer.Parse throws on a non-numeric timeout; SaveInitialControl catches that and
            ' returns False.
            .TMOut = Integer.Parse(txtTMOut.Text)
            ' With no port chosen, Comm keeps the new config's default.
            If cmbSrlComm.Text <> "" Then .Comm = Byte.Parse(cmbSrlComm.Text)
            .BaudRate(clsPortConfig.enmMode.Control) = cmbBaudrate.SelectedIndex
            .DataBit(clsPortConfig.enmMode.Control) = cmbDataBit.SelectedIndex
            .Parity = cmbParity.SelectedIndex
            .StopBit(clsPortConfig.enmMode.Control) = cmbStopBit.SelectedIndex
            .Flow(clsPortConfig.enmMode.Control) = cmbFlow.SelectedIndex
            .isAutoBaudRate = chkAutoBaud.Checked
        End With
        Return portCTRL
    End Function

    ''' <summary>
    ''' The dialog into dataINI: the connection type, the Serial tab, and the USB port chosen,
    ''' "COM4" giving Comm 4.
    ''' </summary>
    Private Function SaveInitialControl() As Boolean
        Try
            dataINI.TypCon = cmbCon.SelectedIndex
            ' The Serial config is replaced by a new object rather than changed in place.
            dataINI.Serial = GetPortCfgFromCTRL()
            ' The USB config shares the Serial tab's timeout.
            dataINI.USB.TMOut = dataINI.Serial.TMOut
            ' With no USB port chosen, the stored USB port stays as it was.
            If cmbSelect.Text <> "" Then
                dataINI.USBComm = cmbSelect.Text
                dataINI.USB.Comm = Byte.Parse(cmbSelect.Text.Substring(3))
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' +ICF formats 1 to 6 of V.25ter as data bits, parity (P for odd or even) and stop bits.
    ''' </summary>
    Private Shared ReadOnly ICFFormat() As String = {"", "8N2", "8P1", "8N1", "7N2", "7P1", "7N1"}

    ''' <summary>
    ''' Takes the values of +IPR (0 is autobaud), +IFC (DCE by DTE, DTE by DCE: 0 none, 1 XON/XOFF,
    ''' 2 RTS/CTS) and +ICF (format, parity: 0 odd, 1 even) into port and shows them in the Serial
    ''' tab. False, with port untouched, on a value it can't take.
    ''' </summary>
    Private Function DisPlayControl(ByVal strIPR As String, ByVal strIFC As String, ByVal strICF As String) As Boolean
        Try
            ' For example, IPR "9600", IFC "2,2" and ICF "5,1" give rate 9600, flow 2, format
            ' "7P1" and parity 1 + 1, which is Even.
            Dim intRate As Integer = Integer.Parse(strIPR.Trim)
            Dim arIFC() As String = strIFC.Trim.Split(","c)
            Dim intFlow As Integer = Integer.Parse(arIFC(0))
            Dim arICF() As String = strICF.Trim.Split(","c)
            Dim strFormat As String = ICFFormat(Integer.Parse(arICF(0)))
            Dim parity As clsPortConfig.enmParity = clsPortConfig.enmParity.None
            ' Odd 0 and even 1 shift by one onto enmParity's Odd and Even; anything above 1 is
            ' refused below.
            If strFormat(1) = "P"c Then parity = Integer.Parse(arICF(1)) + 1

            ' With autobaud the module follows the rate the port is at now. An unlisted rate leaves
            ' the new config at its default, and is refused.
            Dim intSpeed As Integer = If(intRate = 0, SerialPort1.BaudRate, intRate)
            Dim portRead As New clsPortConfig
            portRead(clsPortConfig.enmMode.Device) = intSpeed

            ' One Handshake value covers both directions, so the two +IFC numbers must agree and
            ' be no more than 2.
            If intFlow <> Integer.Parse(arIFC(1)) OrElse intFlow > 2 OrElse parity > clsPortConfig.enmParity.Even _
                    OrElse portRead(clsPortConfig.enmMode.Device) <> intSpeed Then
                ShowTssl("Error! Func DisPlayControl : Can't take " & strIPR & " / " & strIFC & " / " & strICF)
                Return False
            End If

            ' port changes only after every check has passed, and the rate and flow go in as
            ' Direct-mode values.
            port.isAutoBaudRate = (intRate = 0)
            port(clsPortConfig.enmMode.Direct) = portRead(clsPortConfig.enmMode.Direct)
            port.Flow(clsPortConfig.enmMode.Direct) = intFlow
            port.DataBit(clsPortConfig.enmMode.Device) = Integer.Parse(strFormat.Substring(0, 1))
            port.Parity = parity
            port.StopBit(clsPortConfig.enmMode.Device) = Integer.Parse(strFormat.Substring(2))
            ' Shows the accepted values in the Serial tab.
            RefreshCTRLfromPortcurrent()
            Return True
        Catch ex As Exception
            ShowTssl("Error! Func DisPlayControl : " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes portCFG to the module on the open port with AT+IFC, AT+ICF and AT+IPR (0 for
    ''' AutoBaudrate). The module answers OK at its old settings and then switches, so the port
    ''' follows it after each OK. On success port holds the new settings.
    ''' </summary>
    Private Function SetModemConfig(ByVal portCFG As clsPortConfig) As Boolean
        ' Odd and even both map to "P", because the table doesn't tell them apart. For example, 8
        ' bits, even parity and 1 stop bit give "8P1".
        Dim strFrame As String = portCFG.DataBit(clsPortConfig.enmMode.Device).ToString & _
            If(portCFG.Parity = clsPortConfig.enmParity.None, "N", "P") & portCFG.StopBit(clsPortConfig.enmMode.Device).ToString
        Dim intFormat As Integer = Array.IndexOf(ICFFormat, strFrame)
        ' A three-character frame never matches the blank entry, so a result below 1 means the
        ' frame is not in the table; "8P2", for example, is refused.
        If intFormat < 1 Then
            MessageBox.Show("The module can't take this frame format.", "Write Config - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Dim strFlow As String = portCFG.Flow(clsPortConfig.enmMode.Direct).ToString
        ' For example, RTS/CTS with 7 bits, even parity and 1 stop bit at a listed rate sends
        ' AT+IFC=2,2, then AT+ICF=5,1, then AT+IPR with that rate.
        Dim strCmds() As String = {"AT+IFC=" & strFlow & "," & strFlow, _
                                   "AT+ICF=" & intFormat.ToString & If(portCFG.Parity = clsPortConfig.enmParity.None, "", "," & (portCFG.Parity - 1).ToString), _
                                   "AT+IPR=" & If(portCFG.isAutoBaudRate, 0, portCFG(clsPortConfig.enmMode.Device)).ToString}
        ' Flow is written first and the rate last. After each OK the matching SerialPort1 settings
        ' change, so the next command goes out at the settings the module now uses.
        For i As Integer = 0 To strCmds.Length - 1
            If Not SendCommand(strCmds(i), 1000).EndsWith(vbCrLf & "OK" & vbCrLf) Then
                MessageBox.Show("Can not set " & strCmds(i) & ".", "Write Config - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            Select Case i
                Case 0
                    SerialPort1.Handshake = portCFG.Flow(clsPortConfig.enmMode.Direct)
                Case 1
                    SerialPort1.DataBits = portCFG.DataBit(clsPortConfig.enmMode.Device)
                    SerialPort1.Parity = portCFG.Parity
                    SerialPort1.StopBits = portCFG.StopBit(clsPortConfig.enmMode.Device)
                Case 2
                    SerialPort1.BaudRate = portCFG(clsPortConfig.enmMode.Device)
            End Select
        Next
        ' Copied field by field into port, which stays the same object as dataINI.portUse.
        port.isAutoBaudRate = portCFG.isAutoBaudRate
        port(clsPortConfig.enmMode.Direct) = portCFG(clsPortConfig.enmMode.Direct)
        port.DataBit(clsPortConfig.enmMode.Direct) = portCFG.DataBit(clsPortConfig.enmMode.Direct)
        port.Parity = portCFG.Parity
        port.StopBit(clsPortConfig.enmMode.Direct) = portCFG.StopBit(clsPortConfig.enmMode.Direct)
        port.Flow(clsPortConfig.enmMode.Direct) = portCFG.Flow(clsPortConfig.enmMode.Direct)
        Return True
    End Function
End Class
