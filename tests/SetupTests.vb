Imports System.IO
Imports System.Xml.Linq
Imports ObroLix

''' <summary>
''' Tests of the Setup dialog opened from the main form: how it shows the stored settings, how it
''' locks the frame for auto baud rate, and how OK saves its choices.
''' </summary>
Public Class SetupTests

    ''' <summary>Starts the program on the given settings and runs act inside its Setup dialog.</summary>
    Friend Shared Sub InSetup(ByVal ui As UI, ByVal edit As Action(Of clsDataINI), ByVal act As Action(Of frmSetup))
        ' Settings gets a phone book made by Book and an empty site, and edit changes the values
        ' before they are written.
        Settings(Book("setup.xml", "Alpha:111"), "", edit)
        Dim f = MainForm()
        f.Show()
        ' OnDialog is set before the click because the dialog is modal. PerformClick returns only
        ' after act closes it, and UI hands act the dialog from within the dialog's own loop.
        ui.OnDialog = Sub(d) act(CType(d, frmSetup))
        f.btnSetup.PerformClick()
    End Sub

    <Fact>
    Public Sub TheStoredSettingsShowAndTheTabFollowsTheConnectionType()
        UI.Run(Sub()
                   Using ui As New UI
                       Dim shown As String = "", tabs As String = ""
                       InSetup(ui, Sub(ini)
                                       ini.TypCon = clsDataINI.enmTypCon.Serial
                                       ini.Serial(clsPortConfig.enmMode.Device) = 9600
                                       ini.Serial.DataBit(clsPortConfig.enmMode.Device) = 7
                                       ini.Serial.Parity = clsPortConfig.enmParity.Even
                                       ini.Serial.StopBit(clsPortConfig.enmMode.Device) = 2
                                       ini.Serial.Flow(clsPortConfig.enmMode.Direct) = clsPortConfig.enmFlow.hardware
                                   End Sub,
                               Sub(s)
                                   ' These texts are read before any change, so they show the
                                   ' stored Serial values as the dialog loaded them, including 2
                                   ' stop bits and hardware flow.
                                   shown = String.Join(" ", s.cmbCon.Text, s.cmbBaudrate.Text, s.cmbDataBit.Text, s.cmbParity.Text, s.cmbStopBit.Text, s.cmbFlow.Text)
                                   ' Serial opens on tab 1, and choosing cmbCon index 0 switches
                                   ' to tab 0, which gives "10".
                                   tabs = s.tbcCon.SelectedIndex.ToString
                                   s.cmbCon.SelectedIndex = 0
                                   tabs &= s.tbcCon.SelectedIndex.ToString
                                   s.Close()
                               End Sub)
                       Assert.Equal("Serial 9600 7 Even 2 hardware", shown)
                       Assert.Equal("10", tabs)
                       MainForm().Dispose()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AutoBaudrateSets8N1AndLocksThem()
        UI.Run(Sub()
                   Using ui As New UI
                       Dim locked As String = "", freed As Boolean
                       ' Parity is stored as Odd so that the switch to None when auto baud rate is
                       ' checked can be seen.
                       InSetup(ui, Sub(ini) ini.Serial.Parity = clsPortConfig.enmParity.Odd,
                               Sub(s)
                                   ' Data bits index 1 (7) is chosen first, so the 8 read below
                                   ' must come from the check box.
                                   s.cmbDataBit.SelectedIndex = 1
                                   s.chkAutoBaud.Checked = True
                                   locked = String.Join(" ", s.cmbDataBit.Text, s.cmbParity.Text, s.cmbStopBit.Text, s.cmbBaudrate.Enabled, s.cmbDataBit.Enabled, s.cmbParity.Enabled, s.cmbStopBit.Enabled)
                                   s.chkAutoBaud.Checked = False
                                   ' After unchecking, only baud rate and parity are checked for
                                   ' being enabled again.
                                   freed = s.cmbBaudrate.Enabled AndAlso s.cmbParity.Enabled
                                   s.Close()
                               End Sub)
                       Assert.Equal("8 None 1 False False False False", locked)
                       Assert.True(freed)
                       MainForm().Dispose()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub OkStoresTheDialogInTheSettingsAndEnablesDial()
        UI.Run(Sub()
                   ' With no settings file, showing the main form brings up Setup by itself. That
                   ' is why OnDialog is set before the form is shown and no button is clicked.
                   File.Delete(InitialPath)
                   Using ui As New UI
                       ui.OnDialog = Sub(d)
                                         Dim s = CType(d, frmSetup)
                                         s.cmbCon.SelectedIndex = 1
                                         ' Baud rate index 2 is saved as _19200 and parity index 2
                                         ' as Even, as the checks on the saved file below show.
                                         s.cmbBaudrate.SelectedIndex = 2
                                         s.cmbParity.SelectedIndex = 2
                                         s.btnOK.PerformClick()
                                     End Sub
                       Dim f = MainForm()
                       f.Show()
                       ' Dial is enabled once OK has stored the settings, even though the program
                       ' started without a settings file.
                       Assert.True(f.btnDial.Enabled)
                       Assert.Equal("Serial", Saved("TypeCon"))
                       ' The saved file keeps the baud rate as the text _19200 in a BaudRate
                       ' element under SerialPort.
                       Assert.Equal("_19200", XDocument.Load(InitialPath).Descendants("SerialPort").Elements("BaudRate").Single().Value)
                       Assert.Equal("Even", XDocument.Load(InitialPath).Descendants("SerialPort").Elements("Parity").Single().Value)
                       f.Dispose()
                   End Using
               End Sub)
    End Sub
End Class
