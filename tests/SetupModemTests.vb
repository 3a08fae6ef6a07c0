Imports ObroLix

''' <summary>The Setup dialog's modem jobs, against the module stand-in (serial COM3, USB COM4).</summary>
Public Class SetupModemTests

    ''' <summary>
    ''' Starts the module stand-in with options and the program on COM3, runs act in its Setup
    ''' dialog, closes both, and returns the messages the program showed.
    ''' </summary>
    Private Shared Function InSetupOnCom3(ByVal options As String, ByVal act As Action(Of frmSetup)) As String()
        ' The messages are copied out inside the thread body because UI.Run's thread has ended by
        ' the time this function returns.
        Dim shown As String() = Nothing
        UI.Run(Sub()
                   ' The modem process starts before the program opens its ports. At the end of
                   ' the block, the UI helper is disposed before the process is killed.
                   Using m As New StubModem(options), ui As New UI
                       SetupTests.InSetup(ui, Sub(ini) ini.Serial.Comm = 3,
                                          Sub(s)
                                              act(s)
                                              ' Closing the dialog lets the btnSetup click, and so
                                              ' InSetup, return.
                                              s.Close()
                                          End Sub)
                       ' Pumps messages a little longer so that a box shown just after the dialog
                       ' closes is still recorded.
                       UI.Wait(300)
                       shown = ui.Messages.ToArray()
                       MainForm().Dispose()
                   End Using
               End Sub)
        Return shown
    End Function

    ''' <summary>Chooses COM3 and a frame on the Serial tab: speed index, data bits index, parity.</summary>
    Private Shared Sub SerialTab(ByVal s As frmSetup, ByVal baud As Integer, ByVal dataBit As Integer, ByVal parity As Integer)
        ' Index 1 of cmbCon is the Serial connection, index 0 of cmbSrlComm is the only serial
        ' port listed (3), and stop bits index 0 is 1.
        s.cmbCon.SelectedIndex = 1
        s.cmbSrlComm.SelectedIndex = 0
        s.cmbBaudrate.SelectedIndex = baud
        s.cmbDataBit.SelectedIndex = dataBit
        s.cmbParity.SelectedIndex = parity
        s.cmbStopBit.SelectedIndex = 0
    End Sub

    <Fact>
    Public Sub PortListsComeFromTheRegistry()
        Dim serial As String = "", usb As String = ""
        ' Both lists are read in one dialog by switching the connection type. Serial ports are
        ' listed by number and USB ports by name.
        InSetupOnCom3("", Sub(s)
                              s.cmbCon.SelectedIndex = 1
                              serial = String.Join(",", s.cmbSrlComm.Items.Cast(Of String))
                              s.cmbCon.SelectedIndex = 0
                              usb = String.Join(",", s.cmbSelect.Items.Cast(Of String))
                          End Sub)
        Assert.Equal("3", serial)
        Assert.Equal("COM4", usb)
    End Sub

    ''' <summary>
    ''' The module is found at the speed at list index 5 over either connection, but not at index 1
    ''' (9600). The modem option makes the program refuse the module with a not-supported message.
    ''' </summary>
    <Theory>
    <InlineData(0, 5, "", "Module detected.")>
    <InlineData(1, 5, "", "Module detected.")>
    <InlineData(1, 1, "", "Module isn't found.")>
    <InlineData(1, 5, "--gpio 1010", "This Module isn't ZALDEDOR Product." & vbCrLf & "This Software support ZALDEDOR Product Only!")>
    Public Sub TestLooksForTheModule(ByVal connection As Integer, ByVal baud As Integer, ByVal modemOption As String, ByVal message As String)
        Dim messages = InSetupOnCom3(modemOption, Sub(s)
                                                      SerialTab(s, baud, 0, 0)
                                                      s.cmbCon.SelectedIndex = connection
                                                      ' The USB port list only matters on the USB
                                                      ' connection, where its first entry is COM4.
                                                      If connection = 0 Then s.cmbSelect.SelectedIndex = 0
                                                      s.btnTest.PerformClick()
                                                  End Sub)
        ' Exactly one box is expected, so a single Test click shows a single message.
        Assert.Equal({message}, messages)
    End Sub

    <Fact>
    Public Sub SetModemWritesSettingsThatTheNextTestFinds()
        Dim shown As String = ""
        Dim messages = InSetupOnCom3("", Sub(s)
                                             ' Indexes 1, 1 and 2 select 9600, 7 data bits and
                                             ' Even parity, with 1 stop bit from SerialTab.
                                             SerialTab(s, 1, 1, 2)
                                             s.btnSet.PerformClick()
                                             shown = String.Join(" ", s.cmbBaudrate.Text, s.cmbDataBit.Text, s.cmbParity.Text, s.cmbStopBit.Text)
                                             ' Test then finds the module at the frame that Set
                                             ' has just written.
                                             s.btnTest.PerformClick()
                                         End Sub)
        Assert.Equal({"Write Config Successful.", "Module detected."}, messages)
        Assert.Equal("9600 7 Even 1", shown)
    End Sub

    <Fact>
    Public Sub AutoScanFindsTheModuleAndStopsOnASecondClick()
        Dim shown As String = ""
        Dim messages = InSetupOnCom3("", Sub(s)
                                             SerialTab(s, 1, 1, 2)
                                             s.btnSet.PerformClick()
                                             ' The dialog is moved off the written frame so the
                                             ' scan has to search for it.
                                             SerialTab(s, 5, 0, 0)
                                             ' The timed click arrives from the message loop while
                                             ' a scan is running. The message order shows that it
                                             ' stops the scan started on the next line, and the
                                             ' click after that runs a second scan to success.
                                             UI.After(1500, Sub() s.btnScan.PerformClick())
                                             s.btnScan.PerformClick()
                                             s.btnScan.PerformClick()
                                             ' After the scan, the boxes hold the frame it found
                                             ' and the button caption is back to Auto Scan.
                                             shown = String.Join(" ", s.cmbBaudrate.Text, s.cmbDataBit.Text, s.cmbParity.Text, s.cmbStopBit.Text, s.cmbFlow.Text, s.btnScan.Text)
                                         End Sub)
        Assert.Equal({"Write Config Successful.", "scan abort by user", "Scan succeed. Module detected"}, messages)
        Assert.Equal("9600 7 Even 1 none Auto Scan", shown)
    End Sub

    <Fact>
    Public Sub DebugSendsATypedCommandAndShowsTheReply()
        Dim log As String = "", cleared As String = Nothing
        InSetupOnCom3("", Sub(s)
                              ' The send and read boxes are used on tab 2.
                              s.tbcCon.SelectedIndex = 2
                              s.txtSend.Text = "AT+CPIN?"
                              ' A carriage return passed through the protected OnKeyPress sends
                              ' the typed command, as pressing Enter would.
                              UI.Raise(s.txtSend, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
                              log = s.txtRead.Text
                              s.btnClear.PerformClick()
                              cleared = s.txtRead.Text
                          End Sub)
        Assert.Contains("<< AT+CPIN?", log)
        ' Sent lines are logged with << and replies with >>. The reply starts with the command
        ' echoed back and ended by CR CR LF, followed by the status lines.
        Assert.Contains(">> AT+CPIN?" & vbCr & vbCrLf & "+CPIN: READY" & vbCrLf & vbCrLf & "OK" & vbCrLf, log)
        Assert.Equal("", cleared)
    End Sub
End Class
