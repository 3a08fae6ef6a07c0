Imports System.IO
Imports ObroLix

''' <summary>
''' The rules that the jobs rest on: the settings file and the port configuration's conversions.
''' </summary>
Public Class RulesTests

    ''' <summary>
    ''' A round trip through storage: Settings writes the file from the edited values, and a fresh
    ''' clsDataINI reads it back, so every value checked below has been saved and reopened.
    ''' </summary>
    <Fact>
    Public Sub SettingsSavedThenOpenedGiveTheSameSettings()
        UI.Run(Sub()
                   Settings("/books/a.xml", "Alpha : 111",
                            Sub(ini)
                                ini.TypCon = clsDataINI.enmTypCon.USB
                                ini.USBComm = "COM4"
                                ini.USB.Comm = 4
                                ini.USB.isAutoBaudRate = True
                                ini.Serial.Comm = 7
                                ini.Serial.TMOut = 900
                                ' The default indexed property in Device mode sets the baud rate,
                                ' and BaudRate(Device) later reads the same 4800 back.
                                ini.Serial(clsPortConfig.enmMode.Device) = 4800
                                ini.Serial.DataBit(clsPortConfig.enmMode.Device) = 7
                                ini.Serial.Parity = clsPortConfig.enmParity.Odd
                                ini.Serial.StopBit(clsPortConfig.enmMode.Device) = 2
                                ini.Serial.Flow(clsPortConfig.enmMode.Direct) = clsPortConfig.enmFlow.hardware
                            End Sub)
                   Dim back As New clsDataINI
                   Assert.True(back.OpenInitialFile())
                   ' USB.TMOut is expected to read 900 though only Serial.TMOut was set, so the
                   ' timeout comes back the same for both ports.
                   Assert.Equal("/books/a.xml|Alpha : 111|USB|COM4|4|True|900", String.Join("|", back.PhoneBookPath, back.SiteUse, back.TypCon, back.USBComm, back.USB.Comm, back.USB.isAutoBaudRate, back.USB.TMOut))
                   With back.Serial
                       ' Serial.isAutoBaudRate stays False while USB's is True, so each port
                       ' configuration keeps its own flag; Flow(Direct) reads back as 2 after
                       ' hardware was written in that mode.
                       Assert.Equal("7|900|4800|7|Odd|2|2|False", String.Join("|", .Comm, .TMOut, .BaudRate(clsPortConfig.enmMode.Device), .DataBit(clsPortConfig.enmMode.Device), .Parity, .StopBit(clsPortConfig.enmMode.Device), .Flow(clsPortConfig.enmMode.Direct), .isAutoBaudRate))
                   End With
                   ' With TypCon set to USB, portUse is the USB configuration object itself.
                   Assert.Same(back.USB, back.portUse)
               End Sub)
    End Sub

    ''' <summary>
    ''' Each case edits one fragment of a valid saved file. An empty replacement removes the
    ''' element, and the last case leaves a tag unclosed. If the good text were not in the file,
    ''' Replace would change nothing and the file would still open.
    ''' </summary>
    <Theory>
    <InlineData("<Product>ObroLix</Product>", "<Product>Other</Product>")>
    <InlineData("<FileType>Initial</FileType>", "<FileType>Phone_Book</FileType>")>
    <InlineData("<FileVersion>1.0</FileVersion>", "<FileVersion>2.0</FileVersion>")>
    <InlineData("<Parity>None</Parity>", "<Parity>Space</Parity>")>
    <InlineData("<Comm>1</Comm>", "")>
    <InlineData("<ZALDEDOR>", "<ZALDEDOR")>
    Public Sub SettingsThatAreWrongOrIncompleteDoNotOpen(ByVal good As String, ByVal bad As String)
        UI.Run(Sub()
                   Settings("", "")
                   File.WriteAllText(InitialPath, File.ReadAllText(InitialPath).Replace(good, bad))
                   ' The UI helper answers any modal box that OpenInitialFile shows, so the test
                   ' thread is not left waiting.
                   Using ui As New UI
                       Assert.False(New clsDataINI().OpenInitialFile())
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub PortConfigConvertsBetweenListIndexesAndLineValues()
        Dim cfg As New clsPortConfig
        ' Device mode takes line values and Control mode gives list indexes, so 9600 reads back as
        ' index 1.
        cfg(clsPortConfig.enmMode.Device) = 9600
        Assert.Equal(1, cfg(clsPortConfig.enmMode.Control))
        ' 2400 is not taken, and the Device value stays 9600.
        cfg(clsPortConfig.enmMode.Device) = 2400
        Assert.Equal(9600, cfg(clsPortConfig.enmMode.Device))
        cfg.DataBit(clsPortConfig.enmMode.Control) = 1
        Assert.Equal(7, cfg.DataBit(clsPortConfig.enmMode.Device))
        cfg.StopBit(clsPortConfig.enmMode.Device) = 2
        Assert.Equal(1, cfg.StopBit(clsPortConfig.enmMode.Direct))
        cfg.Flow(clsPortConfig.enmMode.Direct) = clsPortConfig.enmFlow.XonXoff
        ' XonXoff written in Direct mode reads -1 in Control mode.
        Assert.Equal(-1, cfg.Flow(clsPortConfig.enmMode.Control))
        cfg.Flow(clsPortConfig.enmMode.Control) = 1
        Assert.Equal(clsPortConfig.enmFlow.hardware, CType(cfg.Flow(clsPortConfig.enmMode.Device), clsPortConfig.enmFlow))
        ' Writing that -1 back does not select XonXoff: Control still reads 1, the index from the
        ' hardware value set just before.
        cfg.Flow(clsPortConfig.enmMode.Control) = -1
        Assert.Equal(1, cfg.Flow(clsPortConfig.enmMode.Control))
    End Sub
End Class
