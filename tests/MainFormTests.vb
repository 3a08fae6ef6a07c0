Imports System.IO
Imports ObroLix

Public Class MainFormTests

    <Fact>
    Public Sub StartReadsSettingsFillsSitesAndRestoresTheLastSite()
        UI.Run(Sub()
                   ' Initial.xml names the book, Beta as the last site and port 3. lblComm is
                   ' expected to show the bare number, and the combo to reopen on Beta.
                   Settings(Book("start.xml", "Alpha:111", "Beta:222"), "Beta : 222", Sub(ini) ini.Serial.Comm = 3)
                   Using ui As New UI
                       Dim f = MainForm()
                       f.Show()
                       Assert.Equal("3", f.lblComm.Text)
                       ' Sites are listed as "Name : Tel" in the order the book was written.
                       Assert.Equal({"Alpha : 111", "Beta : 222"}, f.cmbDial.Items.Cast(Of String)())
                       Assert.Equal("Beta : 222", f.cmbDial.Text)
                       Assert.True(f.btnDial.Enabled)
                       Assert.Empty(ui.Messages)
                       f.Close()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub StartWithoutSettingsWarnsAndOpensSetup()
        UI.Run(Sub()
                   ' With no Initial.xml the form is expected to warn, open frmSetup and leave
                   ' Dial disabled.
                   File.Delete(InitialPath)
                   Using ui As New UI
                       Dim f = MainForm()
                       f.Show()
                       Assert.Equal({"Can't open Initial File."}, ui.Messages)
                       Assert.Equal({"frmSetup"}, ui.Dialogs)
                       Assert.False(f.btnDial.Enabled)
                       f.Dispose()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub StartFallsBackToThePhoneBookBesideTheProgram()
        UI.Run(Sub()
                   Book("PhoneBook.xml", "Beside:999")
                   ' Initial.xml points at a book that does not exist, so the sites are expected
                   ' to come from PhoneBook.xml in AppDir.
                   Settings(Path.Combine(AppDir, "gone.xml"), "")
                   Dim f = MainForm()
                   f.Show()
                   Assert.Equal({"Beside : 999"}, f.cmbDial.Items.Cast(Of String)())
                   f.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub CloseSavesTheSiteLastChosen()
        UI.Run(Sub()
                   Settings(Book("close.xml", "Alpha:111", "Beta:222"), "")
                   Dim f = MainForm()
                   f.Show()
                   f.cmbDial.SelectedIndex = 1
                   ' In WinForms, setting SelectedIndex from code does not raise
                   ' SelectionChangeCommitted, because that event fires only on a user's pick. The
                   ' test therefore raises it itself.
                   UI.Raise(f.cmbDial, "OnSelectionChangeCommitted", EventArgs.Empty)
                   f.Close()
                   ' Closing is expected to write both the chosen site and the book path back to
                   ' Initial.xml, which Saved reads.
                   Assert.Equal("Beta : 222", Saved("SiteUse"))
                   Assert.Equal(Path.Combine(AppDir, "close.xml"), Saved("FilePath"))
               End Sub)
    End Sub

    <Fact>
    Public Sub AboutIsTitledFromTheProgramAndLinksToTheWebSite()
        UI.Run(Sub()
                   Settings(Book("about.xml"), "")
                   Using ui As New UI
                       Dim f = MainForm()
                       f.Show()
                       Dim title As String = "", link As String = ""
                       ' The handler reads the About box's title and the data of its first link,
                       ' then closes the box so the click on btnAbout can finish.
                       ui.OnDialog = Sub(d)
                                         title = d.Text
                                         link = CType(d, frmAbout).llbWeb.Links(0).LinkData.ToString()
                                         d.Close()
                                     End Sub
                       f.btnAbout.PerformClick()
                       Assert.Equal("About ObroLix", title)
                       Assert.Equal("www.abc.example", link)
                       f.Dispose()
                   End Using
               End Sub)
    End Sub
End Class
