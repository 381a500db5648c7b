''' <summary>
''' Holds the proxy settings for outgoing requests and checks that they are complete. Each string
''' setter ignores Nothing and trims its value, so the string properties start empty and are never
''' null. ProxyPort ignores negative values, and 0 means no port was given. ValidateProxy returns
''' True at once when the proxy is off. Otherwise it requires the ID, password and address in that
''' order, puts the first missing one's message in ValidationMessage, and leaves that message
''' untouched on success. ProxyDomain is optional. ServiceUtilities keeps one shared instance,
''' validates it before a GET, and builds a credentialed WebProxy from it.
''' </summary>
Friend Class ProxySettings
    Private m_ProxyEnabled As Boolean = False
    Public Property ProxyEnabled() As Boolean
        Get
            Return m_ProxyEnabled
        End Get
        Set(ByVal value As Boolean)
            If Not IsNothing(value) Then m_ProxyEnabled = value
        End Set
    End Property
    Private m_ProxyID As String = ""
    Public Property ProxyID() As String
        Get
            Return m_ProxyID
        End Get
        Set(ByVal value As String)
            If Not IsNothing(value) Then m_ProxyID = value.Trim
        End Set
    End Property
    Private m_ProxyPassword As String = ""
    Public Property ProxyPassword() As String
        Get
            Return m_ProxyPassword
        End Get
        Set(ByVal value As String)
            If Not IsNothing(value) Then m_ProxyPassword = value.Trim
        End Set
    End Property
    Private m_ProxyDomain As String = ""
    Public Property ProxyDomain() As String
        Get
            Return m_ProxyDomain
        End Get
        Set(ByVal value As String)
            If Not IsNothing(value) Then m_ProxyDomain = value.Trim
        End Set
    End Property
    Private m_ProxyAddress As String = ""
    Public Property ProxyAddress() As String
        Get
            Return m_ProxyAddress
        End Get
        Set(ByVal value As String)
            If Not IsNothing(value) Then m_ProxyAddress = value.Trim
        End Set
    End Property
    Private m_ProxyPort As Integer = 0
    Public Property ProxyPort() As Integer
        Get
            Return m_ProxyPort
        End Get
        Set(ByVal value As Integer)
            If Not IsNothing(value) AndAlso value >= 0 Then m_ProxyPort = value
        End Set
    End Property


    Friend Function ValidateProxy(ByRef ValidationMessage As String) As Boolean
        If Not ProxyEnabled Then
            Return True 'not using proxy, don't validate any proxy related information
        End If
        If ProxyID = "" Then
            ValidationMessage = "Proxy ID is required when proxy is enabled"
            Return False
        End If
        If ProxyPassword = "" Then
            ValidationMessage = "Proxy Password is required when proxy is enabled"
            Return False
        End If
        If ProxyAddress = "" Then
            ValidationMessage = "Proxy Address is required"
            Return False
        End If
        Return True
    End Function
End Class
