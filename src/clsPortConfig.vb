''' <summary>
''' Holds the serial settings for a modem port and translates them between two encodings: the enum
''' ordinal used in Control and Direct mode, and the physical values (bits per second, data bits,
''' stop bits) used in Device mode. Baud rate, data length and stop bits are each stored once as an
''' enum field, and indexed properties take an enmMode to pick the encoding on both read and write.
''' Flow control has a third mapping of its own in Control mode. The constructor calls SetNewConfig,
''' so each new instance starts from the same defaults. A shared USBkey string, a path under
''' SYSTEM\\CurrentControlSet\\Enum\\USB, is also kept on the class.
''' </summary>
Public Class clsPortConfig

    '//	Modem Configuration for RS232, Control (Field)
    '//	Do not change Name convention

    Public Enum enmMode As Byte
        ''' <summary>
        ''' Control and Direct share the ordinal encoding for baud, data and stop bits and differ
        ''' only in Flow. Device uses real numbers such as 115200.
        ''' </summary>
        Control = 0
        Direct = 1
        Device = 2
    End Enum

    ''' <summary>
    ''' The values are ordinals, not rates. In Control and Direct mode BaudRate exposes the ordinal
    ''' itself, so _38400 reads as 3, while Device mode reads it as 38400.
    ''' </summary>
    Public Enum enmBaudRate As Integer
        _4800 = 0
        _9600 = 1
        _19200 = 2
        _38400 = 3
        _57600 = 4
        _115200 = 5
    End Enum

    ''' <summary>
    ''' 8 bits is ordinal 0, so an enum field left at its default means 8 data bits.
    ''' </summary>
    Public Enum enmDataLength As Integer
        _8_Bits = 0
        _7_Bits = 1
    End Enum

    ''' <summary>
    ''' Each ordinal is one less than the number of stop bits, which StopBit relies on when it adds
    ''' or subtracts 1.
    ''' </summary>
    Public Enum enmStopBit As Integer
        _1_Bits = 0
        _2_Bits = 1
    End Enum

    Public Enum enmParity As Integer
        None = 0
        Odd = 1
        Even = 2
    End Enum

    Public Enum enmFlow As Integer
        none = 0
        XonXoff = 1
        hardware = 2
    End Enum


    ''' <summary>
    ''' Port number, held as a Byte, so 0 to 255; the default is 1.
    ''' </summary>
    Public m_Comm As Byte
    Public m_TMOut As Integer
    Public m_BaudRate As enmBaudRate
    Public m_DataBit As enmDataLength
    Public m_Parity As enmParity
    Public m_StopBit As enmStopBit
    Public m_Flow As enmFlow
    Public m_strSendEnd As String
    Public m_strReadEnd As String
    ''' <summary>
    ''' SetNewConfig assigns this again, so the initializer has no effect beyond the constructor.
    ''' </summary>
    Public m_isAutoBaudRate As Boolean = False
    ''' <summary>
    ''' The rates that frmSetup.ScanBaudRate walks for this frame format, one per enmBaudRate.
    ''' </summary>
    Public arrBaudrate() As enmBaudRate = CType([Enum].GetValues(GetType(enmBaudRate)), enmBaudRate())
    Public Sub New()

        SetNewConfig()

    End Sub
    ' get newConfig
    Public Sub SetNewConfig()
        ' Resets every setting, including the auto-baud flag, so calling it later discards all
        ' changes; arrBaudrate is left alone.
        m_isAutoBaudRate = False
        m_BaudRate = enmBaudRate._115200
        m_DataBit = enmDataLength._8_Bits
        m_Parity = enmParity.None
        m_StopBit = enmStopBit._1_Bits
        m_Flow = enmFlow.none
        m_Comm = 1
        m_TMOut = 500
        m_strSendEnd = vbCr
        ' The send terminator is a bare carriage return, while the read terminator is the whole CR
        ' LF OK CR LF sequence.
        m_strReadEnd = vbCrLf & "OK" & vbCrLf

    End Sub

    Public Property isAutoBaudRate() As Boolean
        Get
            Return m_isAutoBaudRate
        End Get
        Set(ByVal value As Boolean)
            m_isAutoBaudRate = value
        End Set
    End Property


    ''' <summary>
    ''' Display text only; change the flag through isAutoBaudRate.
    ''' </summary>
    Public ReadOnly Property isAutoBaudStr() As String
        Get
            If m_isAutoBaudRate Then
                Return "Enable"
            Else
                Return "Disable"
            End If
        End Get
    End Property

    Public Property strSendEnd() As String
        Get
            Return m_strSendEnd
        End Get
        Set(ByVal value As String)
            m_strSendEnd = value
        End Set
    End Property

    Public Property strReadEnd() As String
        Get
            Return m_strReadEnd
        End Get
        Set(ByVal value As String)
            m_strReadEnd = value
        End Set
    End Property

    Public Property Comm() As Byte
        Get
            Return m_Comm
        End Get
        Set(ByVal value As Byte)
            m_Comm = value
        End Set
    End Property

    Public Property TMOut() As Integer
        Get
            Return m_TMOut
        End Get
        Set(ByVal value As Integer)
            m_TMOut = value
        End Set
    End Property

    ''' <summary>
    ''' This is the default property, so config(enmMode.Device) reads the rate directly. With
    ''' m_BaudRate = _57600, Control returns 4 and Device returns 57600.
    ''' </summary>
    Default Public Property BaudRate(ByVal Mode As enmMode) As Integer
        Get
            Select Case Mode
                Case enmMode.Control, enmMode.Direct
                    '//  For Internal use & access Databases (NG Return Value)
                    Return CInt(m_BaudRate)
                Case enmMode.Device
                    '//  For Modem Device
                    Select Case m_BaudRate
                        Case enmBaudRate._115200
                            Return 115200
                        Case enmBaudRate._19200
                            Return 19200
                        Case enmBaudRate._38400
                            Return 38400
                        Case enmBaudRate._4800
                            Return 4800
                        Case enmBaudRate._57600
                            Return 57600
                        Case enmBaudRate._9600
                            Return 9600
                    End Select
            End Select
        End Get
        Set(ByVal Value As Integer)
            Select Case Mode
                Case enmMode.Control, enmMode.Direct
                    '//  Access Internal Db
                    m_BaudRate = Value

                Case enmMode.Device
                    '//  Access Modem Device

                    Select Case Value
                        Case 4800
                            m_BaudRate = enmBaudRate._4800
                        Case 9600
                            m_BaudRate = enmBaudRate._9600
                        Case 19200
                            m_BaudRate = enmBaudRate._19200
                        Case 38400
                            m_BaudRate = enmBaudRate._38400
                        Case 57600
                            m_BaudRate = enmBaudRate._57600
                        Case 115200
                            m_BaudRate = enmBaudRate._115200
                    End Select
            End Select
        End Set
    End Property
    '//  -------------------------------------------------------------------------
    Public Property DataBit(ByVal Mode As enmMode) As Integer
        Get
            ' Same scheme as BaudRate: ordinal 0 is shown as 0 here and as 8 in Device mode.
            Select Case Mode
                Case enmMode.Control, enmMode.Direct
                    Return CInt(m_DataBit)
                Case enmMode.Device
                    Select Case m_DataBit
                        Case enmDataLength._8_Bits
                            Return 8
                        Case enmDataLength._7_Bits
                            Return 7
                    End Select
            End Select
        End Get
        Set(ByVal Value As Integer)
            Select Case Mode
                Case enmMode.Control, enmMode.Direct
                    '//  Access Internal Db (Detail)
                    m_DataBit = Value
                Case enmMode.Device
                    '//  Access Device
                    Select Case Value
                        Case 8
                            m_DataBit = enmDataLength._8_Bits
                        Case 7
                            m_DataBit = enmDataLength._7_Bits
                    End Select
            End Select

        End Set
    End Property
    '//  -------------------------------------------------------------------------
    Public Property Parity() As enmParity
        Get
            ' Parity takes no mode, so every caller sees the enum value: 0 None, 1 Odd, 2 Even.
            Return m_Parity
        End Get
        Set(ByVal Value As enmParity)
            m_Parity = Value
        End Set
    End Property
    '//  -------------------------------------------------------------------------
    Public Property StopBit(ByVal Mode As enmMode) As Integer
        Get
            Select Case Mode
                Case enmMode.Control, enmMode.Direct
                    Return CInt(m_StopBit)
                Case enmMode.Device
                    ' Converts the ordinal to a count: _2_Bits (1) becomes 2.
                    Return CInt(m_StopBit) + 1

            End Select

        End Get
        Set(ByVal Value As Integer)
            Select Case Mode
                Case enmMode.Control, enmMode.Direct
                    m_StopBit = Value
                Case enmMode.Device
                    ' The inverse of the getter, so Value must be 1 or 2; 2 becomes ordinal 1,
                    ' which is _2_Bits.
                    m_StopBit = Value - 1
            End Select
        End Set
    End Property
    '//  --------------------------------------------------------------------------
    Public Property Flow(ByVal Mode As enmMode) As Integer
        Get
            Select Case Mode
                Case enmMode.Control
                    '//  Use in configuration port
                    Select Case m_Flow
                        Case enmFlow.none
                            Return 0
                        Case enmFlow.XonXoff
                            Return -1
                        Case enmFlow.hardware
                            Return 1
                    End Select

                ' Direct and Device return the raw ordinal, so hardware reads as 2 here but as 1
                ' in Control mode.
                Case enmMode.Direct, enmMode.Device
                    Return CInt(m_Flow)

            End Select
        End Get
        Set(ByVal Value As Integer)
            Select Case Mode
                Case enmMode.Control
                    Select Case Value
                        Case 0
                            m_Flow = enmFlow.none
                        Case 1
                            m_Flow = enmFlow.hardware
                    End Select

                Case enmMode.Direct, enmMode.Device
                    ' Stores the ordinal unconverted, so callers pass 0, 1 or 2.
                    m_Flow = Value

            End Select
        End Set
    End Property
    '//  ----- Do not care about (CTS CTR)

    '//  26/01/2554 insert USBkey value for identify COM_port from USB2Serial Converstion Chip
    Public Shared USBkey As String = "SYSTEM\\" & _
        "CurrentControlSet\\" & _
        "Enum\\" & _
        "USB\\" & _
        "Vid_114f" & _
        "&Pid_1234"

End Class
