' Holds the program's start-up settings and saves them as an XML file at frmMain.PathInitialFile.
' The settings are the active connection type, a serial and a USB port configuration, a USB comm
' text, a phone book path and a site name. SaveInitialFile writes the tree through the writer
' field and AddXmlNode. OpenInitialFile loads the file into the shared XmlDocument with
' LoadFileXML, checks the header, then pulls each value with ReadTag, whose paths are built by
' rewriting one slot of an array through EditArr. ReadPortConfig fills one port object per block,
' so the names it reads must match the ones the writer uses.
Imports System.Xml

Public Class clsDataINI
    ''' <summary>
    ''' Written into the header, and compared with it on load; a file whose Product text differs is
    ''' refused by OpenInitialFile.
    ''' </summary>
    Public Shared ReadOnly Product As String = "ObroLix"
    Public Enum enmTypCon
        USB
        Serial
    End Enum
    Private xmlDoc As XmlDocument
    Private xtw1 As XmlTextWriter
    ''' <summary>
    ''' Chooses which port object portUse returns; the constructor sets it to Serial, and it is
    ''' saved and restored by its enum name.
    ''' </summary>
    Private m_TypCon As enmTypCon
    Private m_Serial As clsPortConfig
    Private m_USB As clsPortConfig
    Private m_USBComm As String = ""
    Private m_PhoneBookPath As String = ""
    Private m_SiteUse As String = ""
    Public Property SiteUse() As String
        Get
            Return m_SiteUse
        End Get
        Set(ByVal value As String)
            m_SiteUse = value
        End Set
    End Property
    Public Property PhoneBookPath() As String
        Get
            Return m_PhoneBookPath
        End Get
        Set(ByVal value As String)
            m_PhoneBookPath = value
        End Set
    End Property
    Public Property Serial() As clsPortConfig
        Get
            Return m_Serial
        End Get
        Set(ByVal value As clsPortConfig)
            m_Serial = value
        End Set
    End Property
    Public Property USB() As clsPortConfig
        Get
            Return m_USB
        End Get
        Set(ByVal value As clsPortConfig)
            m_USB = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the configuration of the active connection; a TypCon value outside the two enum
    ''' members yields Nothing.
    ''' </summary>
    Public ReadOnly Property portUse() As clsPortConfig
        Get
            Select Case m_TypCon
                Case enmTypCon.Serial
                    Return m_Serial
                Case enmTypCon.USB
                    Return m_USB
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property
    Public Property USBComm() As String
        Get
            Return m_USBComm
        End Get
        Set(ByVal value As String)
            m_USBComm = value
        End Set
    End Property
    Public Property TypCon() As enmTypCon
        Get
            Return m_TypCon
        End Get
        Set(ByVal value As enmTypCon)
            m_TypCon = value
        End Set
    End Property
    ''' <summary>
    ''' Shows a message box for each kind of failure and returns False: a missing file, text that is
    ''' not well-formed XML, or any other load error. A successful Load replaces whatever xmlDoc
    ''' held before.
    ''' </summary>
    Private Function LoadFileXML(ByVal filename As String) As Boolean
        Try
            ' Check file exists
            Const [cstr] As String = "The file '{0}' was not found."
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
    ''' <summary>
    ''' The leading // searches the whole document, so a matching element at any depth counts, not
    ''' only the root. The And evaluates both sides, which still works on Nothing because TypeOf
    ''' Nothing Is XmlElement is False.
    ''' </summary>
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
    ''' <summary>
    ''' Walks a path of element names: the first is found anywhere in the document, and each later
    ''' one is a relative XPath step from the previous match, so a step may carry a predicate. Only
    ''' the last element's InnerText is returned. Example: (ZALDEDOR, PortCFG, USB, Comm) finds
    ''' ZALDEDOR, then its PortCFG child, then its USB child, and returns the Comm text. A missing
    ''' later step returns Nothing, while a missing first element returns an empty string. A
    ''' one-name call also returns an empty string, because the loop skips index 0.
    ''' </summary>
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

        ' WriteLine put a line break after the text; Trim removes it along with any whitespace
        ' around the value.
        ReadTag = sw.ToString.Trim
    End Function
    ''' <summary>
    ''' Overwrites one slot of the caller's array in place and returns the same array. For example,
    ''' {ZALDEDOR, HeaderFile, Product} becomes {ZALDEDOR, HeaderFile, FileType} for the next
    ''' ReadTag and stays changed afterwards.
    ''' </summary>
    Private Function EditArr(ByRef arrEdit() As String, _
                                ByVal EditIndex As Integer, _
                                ByVal strEdit As String) As String()

        arrEdit(EditIndex) = strEdit
        Return arrEdit
    End Function

    ''' <summary>
    ''' Writes one element holding escaped text; xtw1 must be open and inside an element, which is
    ''' only the case during SaveInitialFile.
    ''' </summary>
    Private Sub AddXmlNode(ByVal strElement As String, ByVal strText As String)
        xtw1.WriteStartElement(strElement)
        xtw1.WriteString(strText)
        xtw1.WriteEndElement()
    End Sub
    Public Function SaveInitialFile() As Boolean
        Try
            ' Creates or overwrites the file; a failure to open it, such as a missing folder,
            ' reaches the outer Catch and returns False.
            xtw1 = New XmlTextWriter(frmMain.PathInitialFile, System.Text.Encoding.UTF8)
            Try
                xtw1.Formatting = Formatting.Indented
                xtw1.Indentation = 4
                ' True adds standalone="yes" to the XML declaration.
                xtw1.WriteStartDocument(True)
                xtw1.WriteStartElement("ZALDEDOR")

                xtw1.WriteStartElement("HeaderFile")
                Me.AddXmlNode("Product", Product)
                Me.AddXmlNode("ModuleVersion", "1.1")
                Me.AddXmlNode("FileType", "Initial")
                Me.AddXmlNode("FileVersion", "1.0")
                xtw1.WriteEndElement()

                xtw1.WriteStartElement("PhoneBook")
                Me.AddXmlNode("FilePath", PhoneBookPath)
                Me.AddXmlNode("SiteUse", SiteUse)
                xtw1.WriteEndElement()

                xtw1.WriteStartElement("PortCFG")
                ' The enum name is stored so OpenInitialFile can parse it back with Enum.Parse.
                ' Only the serial timeout is written; on load it is copied to the USB object as
                ' well.
                Me.AddXmlNode("TypeCon", m_TypCon.ToString)
                Me.AddXmlNode("TMOut", m_Serial.TMOut.ToString)

                xtw1.WriteStartElement("USB")
                With m_USB
                    Me.AddXmlNode("USBComm", USBComm)
                    Me.AddXmlNode("isAutoBaudRate", .isAutoBaudStr)
                    Me.AddXmlNode("Comm", .Comm.ToString())
                    ' Reads the port object's default indexed property for Direct mode and stores
                    ' the baud rate as its enum name rather than as a number.
                    Me.AddXmlNode("BaudRate", CType(m_USB(clsPortConfig.enmMode.Direct), clsPortConfig.enmBaudRate).ToString)
                    Me.AddXmlNode("DataBit", CType(.DataBit(clsPortConfig.enmMode.Direct), clsPortConfig.enmDataLength).ToString())
                    Me.AddXmlNode("Parity", .Parity.ToString)
                    Me.AddXmlNode("StopBit", CType(.StopBit(clsPortConfig.enmMode.Direct), clsPortConfig.enmStopBit).ToString)
                    Me.AddXmlNode("Flow", CType(.Flow(clsPortConfig.enmMode.Direct), clsPortConfig.enmFlow).ToString)
                End With
                xtw1.WriteEndElement()

                xtw1.WriteStartElement("SerialPort")
                With m_Serial
                    Me.AddXmlNode("isAutoBaudRate", .isAutoBaudStr)
                    Me.AddXmlNode("Comm", .Comm.ToString())
                    Me.AddXmlNode("BaudRate", CType(m_Serial(clsPortConfig.enmMode.Direct), clsPortConfig.enmBaudRate).ToString)
                    Me.AddXmlNode("DataBit", CType(.DataBit(clsPortConfig.enmMode.Direct), clsPortConfig.enmDataLength).ToString)
                    Me.AddXmlNode("Parity", .Parity.ToString)
                    Me.AddXmlNode("StopBit", CType(.StopBit(clsPortConfig.enmMode.Direct), clsPortConfig.enmStopBit).ToString)
                    Me.AddXmlNode("Flow", CType(.Flow(clsPortConfig.enmMode.Direct), clsPortConfig.enmFlow).ToString)
                End With
                xtw1.WriteEndElement() ' End SerialPort

                xtw1.WriteEndElement() ' End of PortConfig
                xtw1.WriteEndElement() ' End of ZALDEDOR
                ' The Finally still runs after this Return, closing the writer and flushing the
                ' file.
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
    ''' Reads back what SaveInitialFile writes, after the same header checks that clsDataSite makes
    ''' on a phone book. Returns False on any failure; a missing file shows no message of its own.
    ''' </summary>
    Public Function OpenInitialFile() As Boolean
        Try
            If Not My.Computer.FileSystem.FileExists(frmMain.PathInitialFile) Then Return False
            If LoadFileXML(frmMain.PathInitialFile) = False Then Return False
            If IsAvaliableTag("ZALDEDOR") = False Then Return False

            Dim strArgu() As String = {"ZALDEDOR", "HeaderFile", "Product"}
            ' A missing Product element yields Nothing, which VB compares as an empty string, so
            ' it fails this check in the same way as wrong text.
            If ReadTag(strArgu) <> Product Then Return False
            If ReadTag(EditArr(strArgu, 2, "FileType")) <> "Initial" Then Return False
            ' Parsed with the invariant culture so that 1.0 reads the same under any locale: 1.0
            ' passes and 1.1 is refused. A missing element makes Double.Parse throw, and the outer
            ' Catch turns that into False.
            If Double.Parse(ReadTag(EditArr(strArgu, 2, "FileVersion")), System.Globalization.CultureInfo.InvariantCulture) > 1 Then Return False

            ' A new array literal is needed because EditArr left the previous one ending in
            ' FileVersion.
            strArgu = {"ZALDEDOR", "PhoneBook", "FilePath"}
            PhoneBookPath = ReadTag(strArgu)
            SiteUse = ReadTag(EditArr(strArgu, 2, "SiteUse"))

            strArgu = {"ZALDEDOR", "PortCFG", "TypeCon"}
            ' Text that is not an enmTypCon name makes Enum.Parse throw, so the load returns False
            ' after PhoneBookPath and SiteUse have already been overwritten.
            m_TypCon = [Enum].Parse(GetType(enmTypCon), ReadTag(strArgu))
            m_Serial.TMOut = Integer.Parse(ReadTag(EditArr(strArgu, 2, "TMOut")))
            m_USB.TMOut = m_Serial.TMOut
            ' Passed as four names because USBComm sits inside the USB block rather than directly
            ' under PortCFG.
            USBComm = ReadTag("ZALDEDOR", "PortCFG", "USB", "USBComm")
            ' ReadPortConfig catches nothing itself, so a bad value in either block ends the load
            ' here with False, after the earlier fields have changed.
            ReadPortConfig("USB", m_USB)
            ReadPortConfig("SerialPort", m_Serial)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads one port block of SaveInitialFile; the enum names there become the stored indexes.
    ''' </summary>
    Private Sub ReadPortConfig(ByVal strBlock As String, ByVal portCfg As clsPortConfig)
        Dim strArgu() As String = {"ZALDEDOR", "PortCFG", strBlock, "isAutoBaudRate"}
        ' Only the exact text Enable turns automatic baud rate on; any other text, or a missing
        ' element, turns it off.
        portCfg.isAutoBaudRate = (ReadTag(strArgu) = "Enable")
        ' Byte.Parse throws on a missing element or on text outside 0 to 255; the exception passes
        ' up to OpenInitialFile.
        portCfg.Comm = Byte.Parse(ReadTag(EditArr(strArgu, 3, "Comm")))
        ' Each Enum.Parse expects an enum name in the same case that SaveInitialFile writes; only
        ' the Direct mode slot is restored.
        portCfg(clsPortConfig.enmMode.Direct) = [Enum].Parse(GetType(clsPortConfig.enmBaudRate), ReadTag(EditArr(strArgu, 3, "BaudRate")))
        portCfg.DataBit(clsPortConfig.enmMode.Direct) = [Enum].Parse(GetType(clsPortConfig.enmDataLength), ReadTag(EditArr(strArgu, 3, "DataBit")))
        portCfg.Parity = [Enum].Parse(GetType(clsPortConfig.enmParity), ReadTag(EditArr(strArgu, 3, "Parity")))
        portCfg.StopBit(clsPortConfig.enmMode.Direct) = [Enum].Parse(GetType(clsPortConfig.enmStopBit), ReadTag(EditArr(strArgu, 3, "StopBit")))
        portCfg.Flow(clsPortConfig.enmMode.Direct) = [Enum].Parse(GetType(clsPortConfig.enmFlow), ReadTag(EditArr(strArgu, 3, "Flow")))
    End Sub
    ''' <summary>
    ''' OpenInitialFile fills these existing objects rather than replacing them, and SaveInitialFile
    ''' reads from them, so the constructor must run first.
    ''' </summary>
    Public Sub New()
        xmlDoc = New XmlDocument
        ' With no resolver, Load does not fetch external DTDs or entities that a file names.
        xmlDoc.XmlResolver = Nothing

        m_TypCon = enmTypCon.Serial
        m_Serial = New clsPortConfig
        m_USB = New clsPortConfig

    End Sub
End Class
