Imports ObroLix

''' <summary>The Setup dialog's modem jobs, against the module stand-in (serial COM3, USB COM4).</summary>
Public Class SetupModemTests

    Private Shared Sub OnCom3(ByVal ini As clsDataINI)
        ini.Serial.Comm = 3
    End Sub

    ''' <summary>Chooses COM3 and a frame on the Serial tab: speed index, data bits index, parity.</summary>
    Private Shared Sub SerialTab(ByVal s As frmSetup, ByVal baud As Integer, ByVal dataBit As Integer, ByVal parity As Integer)
        s.cmbCon.SelectedIndex = 1
        s.cmbSrlComm.SelectedIndex = 0
        s.cmbBaudrate.SelectedIndex = baud
        s.cmbDataBit.SelectedIndex = dataBit
        s.cmbParity.SelectedIndex = parity
        s.cmbStopBit.SelectedIndex = 0
    End Sub

    <Fact>
    Public Sub PortListsComeFromTheRegistry()
        UI.Run(Sub()
                   Using m As New StubModem(), ui As New UI
                       Dim serial As String = "", usb As String = ""
                       SetupTests.InSetup(ui, AddressOf OnCom3,
                                          Sub(s)
                                              s.cmbCon.SelectedIndex = 1
                                              serial = String.Join(",", s.cmbSrlComm.Items.Cast(Of String))
                                              s.cmbCon.SelectedIndex = 0
                                              usb = String.Join(",", s.cmbSelect.Items.Cast(Of String))
                                              s.Close()
                                          End Sub)
                       Assert.Equal("3", serial)
                       Assert.Equal("COM4", usb)
                       MainForm().Dispose()
                   End Using
               End Sub)
    End Sub

    <Theory>
    <InlineData(0, 5, "", "Module detected.")>
    <InlineData(1, 5, "", "Module detected.")>
    <InlineData(1, 1, "", "Module isn't found.")>
    <InlineData(1, 5, "--gpio 1010", "This Module isn't ZALDEDOR Product." & vbCrLf & "This Software support ZALDEDOR Product Only!")>
    Public Sub TestLooksForTheModule(ByVal connection As Integer, ByVal baud As Integer, ByVal modemOption As String, ByVal message As String)
        UI.Run(Sub()
                   Using m As New StubModem(modemOption), ui As New UI
                       SetupTests.InSetup(ui, AddressOf OnCom3,
                                          Sub(s)
                                              SerialTab(s, baud, 0, 0)
                                              s.cmbCon.SelectedIndex = connection
                                              If connection = 0 Then s.cmbSelect.SelectedIndex = 0
                                              s.btnTest.PerformClick()
                                              s.Close()
                                          End Sub)
                       UI.Wait(300)
                       Assert.Equal({message}, ui.Messages)
                       MainForm().Dispose()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub SetModemWritesSettingsThatTheNextTestFinds()
        UI.Run(Sub()
                   Using m As New StubModem(), ui As New UI
                       Dim shown As String = ""
                       SetupTests.InSetup(ui, AddressOf OnCom3,
                                          Sub(s)
                                              SerialTab(s, 1, 1, 2)
                                              s.btnSet.PerformClick()
                                              shown = String.Join(" ", s.cmbBaudrate.Text, s.cmbDataBit.Text, s.cmbParity.Text, s.cmbStopBit.Text)
                                              s.btnTest.PerformClick()
                                              s.Close()
                                          End Sub)
                       UI.Wait(300)
                       Assert.Equal({"Write Config Successful.", "Module detected."}, ui.Messages)
                       Assert.Equal("9600 7 Even 1", shown)
                       MainForm().Dispose()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AutoScanFindsTheModuleAndStopsOnASecondClick()
        UI.Run(Sub()
                   Using m As New StubModem(), ui As New UI
                       Dim shown As String = ""
                       SetupTests.InSetup(ui, AddressOf OnCom3,
                                          Sub(s)
                                              SerialTab(s, 1, 1, 2)
                                              s.btnSet.PerformClick()
                                              SerialTab(s, 5, 0, 0)
                                              UI.After(1500, Sub() s.btnScan.PerformClick())
                                              s.btnScan.PerformClick()
                                              s.btnScan.PerformClick()
                                              shown = String.Join(" ", s.cmbBaudrate.Text, s.cmbDataBit.Text, s.cmbParity.Text, s.cmbStopBit.Text, s.cmbFlow.Text, s.btnScan.Text)
                                              s.Close()
                                          End Sub)
                       UI.Wait(300)
                       Assert.Equal({"Write Config Successful.", "scan abort by user", "Scan succeed. Module detected"}, ui.Messages)
                       Assert.Equal("9600 7 Even 1 none Auto Scan", shown)
                       MainForm().Dispose()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub DebugSendsATypedCommandAndShowsTheReply()
        UI.Run(Sub()
                   Using m As New StubModem(), ui As New UI
                       Dim log As String = "", cleared As String = Nothing
                       SetupTests.InSetup(ui, AddressOf OnCom3,
                                          Sub(s)
                                              s.tbcCon.SelectedIndex = 2
                                              s.txtSend.Text = "AT+CPIN?"
                                              UI.Raise(s.txtSend, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
                                              log = s.txtRead.Text
                                              s.btnClear.PerformClick()
                                              cleared = s.txtRead.Text
                                              s.Close()
                                          End Sub)
                       UI.Wait(300)
                       Assert.Contains("<< AT+CPIN?", log)
                       Assert.Contains(">> AT+CPIN?" & vbCr & vbCrLf & "+CPIN: READY" & vbCrLf & vbCrLf & "OK" & vbCrLf, log)
                       Assert.Equal("", cleared)
                       MainForm().Dispose()
                   End Using
               End Sub)
    End Sub
End Class
