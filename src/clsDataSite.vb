' Keeps the phone book as a VB Collection of clsSite objects keyed by site name, and saves it to
' or loads it from an XML file the caller chooses. SavePhoneBookFile writes a header, the site
' count, and one Site element per entry, numbered by an Order attribute starting at 0.
' OpenPhoneBookFile loads the file into the shared XmlDocument and shows a message for each header
' problem. It then clears the collection and reads the sites back by Order number, using path
' helpers of the same form as clsDataINI's.
Imports System.Xml

Public Class clsDataSite
    Public Shared ReadOnly Models() As String = {"RC30"}
    Public Shared ReadOnly Product As String = "ObroLix"

    ''' <summary>
    ''' Can be replaced through Sites; loading, saving and the Item lookups all work on whichever
    ''' collection is current.
    ''' </summary>
    Private m_colSites As New Collection
    Public Property Sites() As Collection
        Get
            Return m_colSites
        End Get
        Set(ByVal value As Collection)
            m_colSites = value
        End Set
    End Property

    Private xmlDoc As XmlDocument
    Private xtw1 As XmlTextWriter

    ''' <summary>
    ''' VB Collection indexes start at 1, and an index out of range throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As clsSite
        Get
            Return m_colSites(Index)
        End Get
    End Property
    ''' <summary>
    ''' Looks up by key; entries added by OpenPhoneBookFile are keyed by SiteName. VB Collection
    ''' keys ignore letter case, and a missing key throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Key As String) As clsSite
        Get
            Return m_colSites(Key)
        End Get
    End Property

    ''' <summary>
    ''' Same checks as the clsDataINI version, but the missing-file message names a phone book.
    ''' </summary>
    Private Function LoadFileXML(ByVal filename As String) As Boolean
        Try
            ' Check file exists
            Const [cstr] As String = "The Phone Book file '{0}' was not found."
            If My.Computer.FileSystem.FileExists(filename) = False Then
                MessageBox.Show(String.Format([cstr], filename), "Error - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            ' Load the XML file into XML document
            xmlDoc.Load(filename)

            Return True
        Catch exXmlParseError As System.Xml.XmlException
            ' Report error and end function
            Dim strError As String = "Invalid XML File: " & filename

            MessageBox.Show(strError, "Warning - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Return False
        Catch ex As Exception
            MessageBox.Show("Error! Func LoadFileXML: " & Chr(13) & _
                            Chr(10) & "Filename: " & filename & Chr(13) & Chr(10) & ex.Message)
            Return False
        End Try
    End Function
    Private Function IsAvaliableTag(ByVal strTag As String) As Boolean
        Dim xmlNodeRoot As XmlNode

        ' Select root node
        xmlNodeRoot = xmlDoc.SelectSingleNode("//" + strTag)

        ' Is nothing or don't have child element then end function
        If Not xmlNodeRoot Is Nothing And TypeOf xmlNodeRoot Is XmlElement Then
            Return True
        Else
            Return False
        End If

    End Function
    Private Function ReadTag(ByVal ParamArray strTags() As String) As String
        Dim sw As New System.IO.StringWriter
        Dim xmlNodeRoot As XmlNode
        Dim lngIndex As UInteger

        ' Select root node
        xmlNodeRoot = xmlDoc.SelectSingleNode("//" & strTags(0))

        ' Is nothing or don't have child element then end function
        If (Not xmlNodeRoot Is Nothing And TypeOf xmlNodeRoot Is XmlElement) Then

            ' Loop through strTags() beginning with strTags(1)
            lngIndex = 0
            Dim strTag As String
            Dim xmlNodeTmp As XmlNode
            For Each strTag In strTags
                If lngIndex > 0 Then
                    xmlNodeTmp = xmlNodeRoot.SelectSingleNode(strTags(lngIndex))

                    ' Is nothing and not Element then end function
                    If (Not xmlNodeTmp Is Nothing And TypeOf xmlNodeTmp Is XmlElement) Then

                        If lngIndex = UBound(strTags) Then
                            ' End of strTags() node has found   
                            sw.WriteLine(xmlNodeTmp.InnerText)

                        Else
                            ' Step run at next level
                            xmlNodeRoot = xmlNodeTmp
                        End If
                    Else
                        ' Error: tag not found in strTags()
                        sw.Close()
                        Return Nothing
                    End If
                End If

                lngIndex += 1
            Next strTag
        End If

        ' Clean input stream
        sw.Close()

        ReadTag = sw.ToString.Trim
    End Function
    ''' <summary>
    ''' Changes the caller's array in place, so a path ending in Name becomes one ending in Tel for
    ''' the second ReadTag of each site.
    ''' </summary>
    Private Function EditArr(ByRef arrEdit() As String, _
                                ByVal EditIndex As Integer, _
                                ByVal strEdit As String) As String()

        arrEdit(EditIndex) = strEdit
        Return arrEdit
    End Function
    Public Function OpenPhoneBookFile(ByVal FileName As String) As Boolean
        Try

            'Load XML file
            If LoadFileXML(FileName) = False Then
                ' Error has encountered
                Return False
            End If

            ' Check ZALDEDOR XML File format
            If IsAvaliableTag("ZALDEDOR") = False Then
                MessageBox.Show("This file isn't Zaldedor File.", "Warning - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            Dim strTmp As String = ""

            ' A missing Product element comes back as Nothing, which VB compares as an empty
            ' string, so that case also gets the incompatibility message.
            strTmp = ReadTag("ZALDEDOR", "HeaderFile", "Product")
            If Product <> strTmp Then
                MessageBox.Show("This file isn't compatible with " & Product & ".", "Warning - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If


            strTmp = ReadTag("ZALDEDOR", "HeaderFile", "FileType")
            If strTmp <> "Phone_Book" Then
                MessageBox.Show("This file isn't Phone Book file.", "Warning - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            strTmp = ReadTag("ZALDEDOR", "HeaderFile", "Version")
            ' The invariant culture keeps 1.0 valid under any locale, and any value above 1 is
            ' refused. A missing Version element makes Parse throw, which returns False with no
            ' message.
            Dim dblTmp As Double = Double.Parse(strTmp, System.Globalization.CultureInfo.InvariantCulture)
            If dblTmp > 1 Then
                MessageBox.Show("This program isn't support version.", "Warning - " & frmMain.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            Dim strArgu() As String
            ' The list is emptied only after the header passes, so a rejected file leaves the
            ' current list untouched; a failure after this point leaves it partly filled.
            Sites.Clear()
            Dim intNumOfSite As Integer = 0
            strArgu = {"ZALDEDOR", "Phone_Book", "Number_of_Site"}
            ' A count of 0 skips the loop and leaves an empty phone book; a missing or non-numeric
            ' count throws and returns False.
            intNumOfSite = Integer.Parse(ReadTag(strArgu))

            Dim strName As String = ""
            Dim strTel As String = ""
            Dim i As Integer
            For i = 0 To intNumOfSite - 1
                ' Sites are fetched by their Order attribute, not by their position in the file,
                ' so Site elements stored out of order still load as 0, 1, 2 and so on.
                strArgu = {"ZALDEDOR", "Phone_Book", "Site[@Order='" & i.ToString() & "']", "Name"}
                strName = ReadTag(strArgu)
                strTel = ReadTag(EditArr(strArgu, 3, "Tel"))

                Dim objItem As New clsSite(strName, strTel)
                ' SiteName becomes the key, so two sites whose names match when case is ignored
                ' make Add throw, and the load returns False.
                Sites.Add(objItem, _
                          objItem.SiteName, Nothing, Nothing)
            Next i
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Sub AddXmlNode(ByVal strElement As String, ByVal strText As String)
        xtw1.WriteStartElement(strElement)
        xtw1.WriteString(strText)
        xtw1.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Creates or overwrites the given file; a failure to open or write it returns False, and the
    ''' Finally closes the writer either way.
    ''' </summary>
    Public Function SavePhoneBookFile(ByVal FileName As String) As Boolean
        Try
            xtw1 = New XmlTextWriter(FileName, System.Text.Encoding.UTF8)
            Try
                xtw1.Formatting = Formatting.Indented
                xtw1.Indentation = 4
                xtw1.WriteStartDocument(True)
                xtw1.WriteStartElement("ZALDEDOR")

                xtw1.WriteStartElement("HeaderFile")
                Me.AddXmlNode("Product", Product)
                ' OpenPhoneBookFile checks for exactly this FileType and for an element named
                ' Version, whereas the initial file uses FileVersion.
                Me.AddXmlNode("FileType", "Phone_Book")
                Me.AddXmlNode("Version", "1.0")
                xtw1.WriteEndElement()

                With Me
                    xtw1.WriteStartElement("Phone_Book")
                    ' This count and the Order numbers must match what OpenPhoneBookFile loops
                    ' over: n sites are written as Order 0 to n-1, in collection order.
                    Me.AddXmlNode("Number_of_Site", .Sites.Count.ToString)
                    Dim i As Integer = 0
                    For Each objItem As clsSite In Sites
                        With objItem
                            xtw1.WriteStartElement("Site")
                            ' No prefix and no namespace are given, so the attribute is a plain
                            ' Order that the reader's @Order predicate matches.
                            xtw1.WriteAttributeString(Nothing, "Order", Nothing, i.ToString)
                            Me.AddXmlNode("Name", .SiteName)
                            Me.AddXmlNode("Tel", .TelNum)
                            xtw1.WriteEndElement()
                        End With
                        i += 1
                    Next
                    xtw1.WriteEndElement()
                End With

                xtw1.WriteEndElement() ' End of ZALDEDOR
                Return True
            Catch ex As Exception
                Return False
            Finally
                xtw1.Close()
            End Try
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' XmlResolver is cleared so that loading does not fetch external DTDs or entities that a file
    ''' names.
    ''' </summary>
    Public Sub New()
        xmlDoc = New XmlDocument
        xmlDoc.XmlResolver = Nothing

    End Sub
End Class
