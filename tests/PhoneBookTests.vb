Imports System.IO
Imports System.Windows.Forms
Imports ObroLix

Public Class PhoneBookTests

    ''' <summary>Starts the program on a phone book and opens the phone book dialog on it.</summary>
    Private Shared Sub WithPhoneBook(ByVal ui As UI, ByVal bookPath As String, ByVal act As Action(Of frmTel))
        ' Settings is written before MainForm is used, so the form starts on bookPath. act runs
        ' while frmTel is open, and the dialog is closed afterwards so btnTel's click can return.
        Settings(bookPath, "")
        Dim f = MainForm()
        f.Show()
        ui.OnDialog = Sub(d)
                          act(CType(d, frmTel))
                          d.Close()
                      End Sub
        f.btnTel.PerformClick()
    End Sub

    <Fact>
    Public Sub OpenATypedPathWithEnter()
        UI.Run(Sub()
                   Dim other = Book("other.xml", "Gamma:333", "Delta:444")
                   Using ui As New UI
                       Dim nodes As String() = Nothing
                       WithPhoneBook(ui, Book("open.xml", "Alpha:111"),
                                     Sub(t)
                                         t.txtDesPath.Text = other
                                         ' Char 13 is Enter. Typing it in the path box is expected
                                         ' to load the typed file into the tree, which is read
                                         ' before the dialog closes.
                                         UI.Raise(t.txtDesPath, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
                                         nodes = t.trvBkm.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
                                     End Sub)
                       UI.Wait(300)
                       Assert.Equal({"Gamma : 333", "Delta : 444"}, nodes)
                       Assert.Equal({"Successful Load File Complete."}, ui.Messages)
                       ' Loading in the dialog is expected to refill the main window's site list
                       ' as well, and closing the form to store the new path as FilePath.
                       Assert.Equal({"Gamma : 333", "Delta : 444"}, MainForm().cmbDial.Items.Cast(Of String)())
                       MainForm().Close()
                       Assert.Equal(other, Saved("FilePath"))
                   End Using
               End Sub)
    End Sub

    <Theory>
    <InlineData("missing.xml", Nothing, "The Phone Book file '{0}' was not found.")>
    <InlineData("bad.xml", "<ZALDEDOR>", "Invalid XML File: {0}")>
    <InlineData("other.xml", "<OTHER/>", "This file isn't Zaldedor File.")>
    <InlineData("product.xml", "<ZALDEDOR><HeaderFile><Product>X</Product></HeaderFile></ZALDEDOR>", "This file isn't compatible with ObroLix.")>
    <InlineData("type.xml", "<ZALDEDOR><HeaderFile><Product>ObroLix</Product><FileType>Initial</FileType></HeaderFile></ZALDEDOR>", "This file isn't Phone Book file.")>
    <InlineData("version.xml", "<ZALDEDOR><HeaderFile><Product>ObroLix</Product><FileType>Phone_Book</FileType><Version>1.1</Version></HeaderFile></ZALDEDOR>", "This program isn't support version.")>
    Public Sub WrongFilesAreRefusedWithTheirOwnMessage(ByVal name As String, ByVal content As String, ByVal message As String)
        ' Each row's file gets past the check that the row before it fails: it is missing, then
        ' not XML, then has the wrong root, the wrong Product, the wrong FileType, and finally an
        ' unsupported Version. {0} is filled with the full path.
        UI.Run(Sub()
                   Dim p = Path.Combine(AppDir, name)
                   ' Nothing as content deletes the file, which gives the not-found case.
                   If content Is Nothing Then File.Delete(p) Else File.WriteAllText(p, content)
                   Using ui As New UI
                       Dim data As New clsDataSite
                       ' A site that is already loaded must survive a refused open, so the count
                       ' stays 1.
                       data.Sites.Add(New clsSite("Kept", "1"), "Kept")
                       Assert.False(data.OpenPhoneBookFile(p))
                       Assert.Equal({String.Format(message, p)}, ui.Messages)
                       Assert.Equal(1, data.Sites.Count)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AddSiteThroughTheDialog()
        UI.Run(Sub()
                   Using ui As New UI
                       Dim nodes As String() = Nothing
                       WithPhoneBook(ui, Book("add.xml", "Alpha:111"),
                                     Sub(t)
                                         ' This handler is set inside frmTel's handler so that it
                                         ' serves the nested frmSiteAdd. Dialogs is then expected
                                         ' to list frmTel and then frmSiteAdd.
                                         ui.OnDialog = Sub(d)
                                                           Dim a = CType(d, frmSiteAdd)
                                                           a.txtSite.Text = "Beta"
                                                           a.txtTel.Text = "222"
                                                           a.btnAdd.PerformClick()
                                                       End Sub
                                         t.btnAdd.PerformClick()
                                         nodes = t.trvBkm.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
                                     End Sub)
                       UI.Wait(300)
                       Assert.Equal({"Alpha : 111", "Beta : 222"}, nodes)
                       Assert.Equal({"frmTel", "frmSiteAdd"}, ui.Dialogs)
                   End Using
               End Sub)
    End Sub

    <Theory>
    <InlineData("", "5", "Please insert Site Name.")>
    <InlineData("New", "", "Please insert Telephone number.")>
    <InlineData("New", "12-3", "Telephone number is incorrect. Please insert new Telephone number.")>
    <InlineData("Alpha", "5", "Cannot create New Site: A Site with the name you specified already exists. Specify a different Site name.")>
    <InlineData("New", "111", "Cannot create New Site: A Telephone number you specified already exists. Specify a different Telephone number.")>
    Public Sub AddSiteRefusals(ByVal site As String, ByVal tel As String, ByVal message As String)
        UI.Run(Sub()
                   ' Alpha:111 goes straight into the main form's data. The last two rows are
                   ' refused because the name or the number collides with it.
                   MainForm().datasite.Sites.Add(New clsSite("Alpha", "111"), "Alpha")
                   Using ui As New UI, a As New frmSiteAdd
                       a.Show()
                       a.txtSite.Text = site
                       ' Setting Text directly skips the KeyPress filter tested below, so "12-3"
                       ' reaches the check behind btnAdd.
                       a.txtTel.Text = tel
                       a.btnAdd.PerformClick()
                       Assert.Equal({message}, ui.Messages)
                       Assert.Equal(1, MainForm().datasite.Sites.Count)
                       ' DialogResult None shows that the dialog stays open after each refusal and
                       ' adds nothing.
                       Assert.Equal(DialogResult.None, a.DialogResult)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub TheNumberBoxTakesDigitsOnly()
        UI.Run(Sub()
                   Using a As New frmSiteAdd
                       ' Each key is raised in turn and its KeyChar read back. Refused keys come
                       ' back as char 0, so "1a-8" gives 1, 0, 0, 8.
                       Dim typed = "1a-8".Select(Function(c)
                                                     Dim e As New KeyPressEventArgs(c)
                                                     UI.Raise(a.txtTel, "OnKeyPress", e)
                                                     Return e.KeyChar
                                                 End Function).ToArray()
                       Assert.Equal({"1"c, ChrW(0), ChrW(0), "8"c}, typed)
                   End Using
               End Sub)
    End Sub

    <Theory>
    <InlineData(DialogResult.OK, "Beta : 222")>
    <InlineData(DialogResult.Cancel, "Alpha : 111|Beta : 222")>
    Public Sub DeleteASiteAfterConfirming(ByVal answer As DialogResult, ByVal left As String)
        UI.Run(Sub()
                   Using ui As New UI
                       Dim nodes As String() = Nothing
                       WithPhoneBook(ui, Book("del.xml", "Alpha:111", "Beta:222"),
                                     Sub(t)
                                         ' With OK, Alpha is expected to be deleted; with Cancel,
                                         ' both sites stay.
                                         ui.Answer = answer
                                         ' A right click on node 0 is expected to make Alpha the
                                         ' node the menu acts on. The menu is then closed and its
                                         ' Delete item is clicked directly.
                                         UI.Raise(t.trvBkm, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(t.trvBkm.Nodes(0), MouseButtons.Right, 1, 0, 0))
                                         t.ctmsBkm.Close()
                                         t.tsmiDel.PerformClick()
                                         nodes = t.trvBkm.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
                                     End Sub)
                       UI.Wait(300)
                       Assert.Equal(left.Split("|"c), nodes)
                       Assert.Equal({"Are you sure to delete Alpha site ?"}, ui.Messages)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ClearTheListAfterConfirming()
        UI.Run(Sub()
                   Using ui As New UI
                       Dim count = -1
                       WithPhoneBook(ui, Book("clear.xml", "Alpha:111", "Beta:222"),
                                     Sub(t)
                                         ' The test expects the confirmation to be asked and both
                                         ' the tree and the main window's combo to end up empty.
                                         t.tsmiClear.PerformClick()
                                         count = t.trvBkm.Nodes.Count
                                     End Sub)
                       UI.Wait(300)
                       Assert.Equal(0, count)
                       Assert.Equal({"Are you sure to clear List?"}, ui.Messages)
                       Assert.Empty(MainForm().cmbDial.Items)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub SaveWritesAFileThatOpensInTheSameOrder()
        UI.Run(Sub()
                   Dim target = Path.Combine(AppDir, "saved.xml")
                   File.Delete(target)
                   Using ui As New UI
                       ' The sites are written out of alphabetical order as Zulu, Alpha, Mike, so
                       ' a save that sorted them would fail the order check below.
                       WithPhoneBook(ui, Book("save.xml", "Zulu:9", "Alpha:1", "Mike:5"),
                                     Sub(t)
                                         t.txtDesPath.Text = target
                                         t.btnSave.PerformClick()
                                     End Sub)
                       UI.Wait(300)
                       Assert.Equal({"Save File Successfully."}, ui.Messages)
                       Dim back As New clsDataSite
                       ' A fresh clsDataSite reads the saved file back, so the check does not
                       ' depend on any copy held by the form.
                       Assert.True(back.OpenPhoneBookFile(target))
                       Assert.Equal({"Zulu", "Alpha", "Mike"}, back.Sites.Cast(Of clsSite).Select(Function(s) s.SiteName))
                       MainForm().Close()
                       ' Saving to a new path is expected to make it the book recorded in
                       ' Initial.xml when the form closes.
                       Assert.Equal(target, Saved("FilePath"))
                   End Using
               End Sub)
    End Sub
End Class
