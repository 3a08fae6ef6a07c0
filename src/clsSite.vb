''' <summary>
''' Pairs a site name with a telephone number, both set by the constructor. Afterwards the name is
''' read-only, while the number can be replaced through TelNum.
''' </summary>
Public Class clsSite

    Private m_SiteName As String
    Private m_TelNum As String

    Public Sub New(ByVal SiteName As String, ByVal TelNum As String)
        m_SiteName = SiteName
        m_TelNum = TelNum
    End Sub

    Public ReadOnly Property SiteName() As String
        Get
            Return m_SiteName
        End Get
    End Property
    Public Property TelNum() As String
        Get
            Return m_TelNum
        End Get
        Set(ByVal value As String)
            m_TelNum = value
        End Set
    End Property

End Class
