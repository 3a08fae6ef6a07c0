Imports System.IO
Imports System.Xml.Linq
Imports ObroLix

''' <summary>
''' Test helper: the program's default main form of this thread, and its files written with the
''' program's own writers.
''' </summary>
Public Module Program
    Public ReadOnly AppDir As String = frmMain.GetAppPath()

    Public Function MainForm() As frmMain
        Return ObroLix.My.MyProject.Forms.frmMain
    End Function

    ''' <summary>A phone book of "Name:Tel" sites, saved by clsDataSite.</summary>
    Public Function Book(ByVal fileName As String, ByVal ParamArray sites() As String) As String
        Dim data As New clsDataSite
        For Each s In sites
            data.Sites.Add(New clsSite(s.Split(":"c)(0), s.Split(":"c)(1)), s.Split(":"c)(0))
        Next
        Dim path = IO.Path.Combine(AppDir, fileName)
        Assert.True(data.SavePhoneBookFile(path))
        Return path
    End Function

    ''' <summary>Initial.xml beside the program, saved by clsDataINI; edit changes the settings first.</summary>
    Public Sub Settings(ByVal bookPath As String, ByVal siteUse As String, Optional ByVal edit As Action(Of clsDataINI) = Nothing)
        Dim ini As New clsDataINI With {.PhoneBookPath = bookPath, .SiteUse = siteUse}
        If edit IsNot Nothing Then edit(ini)
        MainForm().PathInitialFile = InitialPath
        Assert.True(ini.SaveInitialFile())
    End Sub

    Public ReadOnly Property InitialPath As String
        Get
            Return Path.Combine(AppDir, "Initial.xml")
        End Get
    End Property

    Public Function Saved(ByVal tag As String) As String
        Return XDocument.Load(InitialPath).Descendants(tag).First().Value
    End Function
End Module
