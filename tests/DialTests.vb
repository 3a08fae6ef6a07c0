Imports System.IO
Imports ObroLix

''' <summary>The main window's modem jobs, against the module stand-in on COM3.</summary>
Public Class DialTests

    ''' <summary>Starts the program on COM3 with the given site chosen.</summary>
    Private Shared Function Started(ByVal site As String) As frmMain
        ' Comm = 3 sends the program to COM3, the name Port links to its pseudo-terminal. The two
        ' sites carry the numbers that the modem options in these tests name, so 555 can be made
        ' busy while 0812345 connects.
        Settings(Book("dial.xml", "Alpha:0812345", "Beta:555"), site, Sub(ini) ini.Serial.Comm = 3)
        Dim f = MainForm()
        f.Show()
        Return f
    End Function

    ''' <summary>
    ''' Starts the module stand-in with options and the program on COM3 with site chosen, runs act
    ''' on the main window with the recorder of its message boxes, and closes it.
    ''' </summary>
    Private Shared Sub OnCom3(ByVal site As String, ByVal options() As String, ByVal act As Action(Of frmMain, UI))
        ' StubModem is created before Started runs and is disposed only after f.Dispose, at End
        ' Using, so the module is there for the whole life of the form.
        UI.Run(Sub()
                   Using m As New StubModem(options), ui As New UI
                       Dim f = Started(site)
                       act(f, ui)
                       f.Dispose()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub DialASiteGoesOnline()
        ' With --dial-ms 300, Tick answers 300 ms after ATD. 0812345 is in neither Busy nor
        ' NoAnswer, so it sets call_, enters data mode, writes 1 to the carrier file and replies
        ' CONNECT 9600.
        OnCom3("Alpha : 0812345", {"--dial-ms", "300"},
               Sub(f, ui)
                   ' The asserts follow the click directly, so the test expects the whole dial,
                   ' CONNECT included, to be over by the time PerformClick returns.
                   f.btnDial.PerformClick()
                   Assert.Equal({"Modem Online!"}, ui.Messages)
                   Assert.Equal("[Status : ONLine] - ObroLix", f.Text)
                   Assert.Equal("Disconnect", f.btnDial.Text)
                   Assert.False(f.btnSetup.Enabled)
               End Sub)
    End Sub

    <Theory>
    <InlineData("Beta : 555", "", "Dial modem fail." & vbCrLf & "Modem : " & vbCrLf & "BUSY" & vbCrLf)>
    <InlineData("", "", "Please select site to dial modem.")>
    <InlineData("Alpha : 0812345", "--no-sim", "SIM isn't Ready. Please check your SIM Card.")>
    Public Sub DialRefusals(ByVal site As String, ByVal modemOption As String, ByVal message As String)
        ' Every row passes --busy 555, so only Beta's number gets BUSY from Tick. --no-sim makes
        ' +CPIN? answer +CME ERROR: 10. An empty modemOption arrives in args as "", which Main's
        ' Select Case skips.
        OnCom3(site, {"--dial-ms", "300", "--busy", "555", modemOption},
               Sub(f, ui)
                   f.btnDial.PerformClick()
                   Assert.Equal({message}, ui.Messages)
                   Assert.Equal("Dial Modem", f.btnDial.Text)
                   Assert.True(f.btnSetup.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub AbortADialWithTheButton()
        ' An 8000 ms dial stays pending well past the click queued at 2500 ms, so that click lands
        ' while the button still reads DisDial and becomes the user's abort.
        OnCom3("Alpha : 0812345", {"--dial-ms", "8000"},
               Sub(f, ui)
                   Dim seen As String = ""
                   UI.After(2500, Sub()
                                      seen = f.btnDial.Text
                                      f.btnDial.PerformClick()
                                  End Sub)
                   f.btnDial.PerformClick()
                   Assert.Equal("DisDial", seen)
                   Assert.Equal({"Dial modem fail." & vbCrLf & "Abort by user"}, ui.Messages)
                   Assert.Equal("Dial Modem", f.btnDial.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub DisconnectGoesOffline()
        OnCom3("Alpha : 0812345", {"--dial-ms", "300"},
               Sub(f, ui)
                   f.btnDial.PerformClick()
                   UI.Wait(1500) ' the module takes "+++" only after a guard time of silence
                   ' The second click, made while online, is the disconnect, and the window is
                   ' expected to show offline again with Setup enabled.
                   f.btnDial.PerformClick()
                   Assert.Equal("[Status : OffLine] - ObroLix", f.Text)
                   Assert.Equal("Dial Modem", f.btnDial.Text)
                   Assert.True(f.btnSetup.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub ReattachToACallLeftUp()
        ' One StubModem spans both runs. call_ is cleared only by ATH, so a call left up by the
        ' first program is still there when the second one starts.
        Using m As New StubModem("--dial-ms", "300")
            UI.Run(Sub()
                       Using ui As New UI
                           Started("Alpha : 0812345").btnDial.PerformClick()
                           Assert.Equal({"Modem Online!"}, ui.Messages)
                           ' The form is disposed without a second click, so the test expects the
                           ' call to stay up for the next run.
                           MainForm().Dispose()
                       End Using
                   End Sub)
            UI.Run(Sub()
                       Using ui As New UI
                           Dim f = Started("Beta : 555")
                           f.btnDial.PerformClick()
                           ' Beta is chosen, yet the message names 0812345, the number left up by
                           ' the first run, and the combo is expected to move to the site that has
                           ' that number.
                           Assert.Equal({"Modem status : OnLine" & vbCrLf & "Telephone Number : 0812345"}, ui.Messages)
                           Assert.Equal("Alpha : 0812345", f.cmbDial.Text)
                           Assert.Equal("[Status : ONLine] - ObroLix", f.Text)
                           f.Dispose()
                       End Using
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub CarrierCheckShowsTheCarrierDetectLine()
        OnCom3("Alpha : 0812345", {"--dial-ms", "300"},
               Sub(f, ui)
                   ' Label2's click is expected to report the carrier line: False before the dial,
                   ' True once Tick has written 1 to the carrier file on CONNECT.
                   UI.Raise(f.Label2, "OnClick", EventArgs.Empty)
                   f.btnDial.PerformClick()
                   UI.Raise(f.Label2, "OnClick", EventArgs.Empty)
                   Assert.Equal({"False", "Modem Online!", "True"}, ui.Messages)
               End Sub)
    End Sub

    <Fact>
    Public Sub UninstallRunsMsiexecWithTheProductCode()
        Dim log = Path.Combine(AppDir, "msiexec.log")
        File.Delete(log)
        ' ObroLix.exe runs as its own mono process with /u= and the code. The test expects the log
        ' named by MSIEXEC_LOG to end up holding /x followed by that code.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDir, "ObroLix.exe") & """ /u={1A2B-3C}") With {.UseShellExecute = False}
        psi.EnvironmentVariables("MSIEXEC_LOG") = log
        Using p = Process.Start(psi)
            Assert.True(p.WaitForExit(30000))
        End Using
        ' The loop waits up to 50 × 100 ms, about 5 s, because the log may appear only after the
        ' program itself has exited.
        For i = 1 To 50
            If File.Exists(log) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("/x {1A2B-3C}", File.ReadAllText(log).Trim())
    End Sub
End Class
