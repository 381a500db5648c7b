''' <summary>
''' Carries one request through the ServiceUtilities send helpers. RequestBody holds the request
''' text and starts as a new empty StringBuilder for each instance. A send helper reads it, then
''' either stores the parsed reply in XMLResponse or sets IsError with a message, and once IsError
''' is set, later helpers skip their work. TransactionErrorMessage is trimmed and uppercased when
''' set, and TransactionErrorCode is trimmed; both ignore Nothing and start empty. XMLResponse also
''' ignores Nothing, so it is never null, but RequestBody's setter accepts Nothing.
''' </summary>
Friend Class TransactionContext
    Private m_RequestBody As Text.StringBuilder
    Public Sub New()
        m_RequestBody = New Text.StringBuilder()
    End Sub
    Private m_Error As Boolean = False
    Public Property IsError() As Boolean
        Get
            Return m_Error
        End Get
        Set(ByVal value As Boolean)
            If Not IsNothing(value) Then m_Error = value
        End Set
    End Property
    Public Property RequestBody() As Text.StringBuilder
        Get
            Return m_RequestBody
        End Get
        Set(ByVal value As Text.StringBuilder)
            m_RequestBody = value
        End Set
    End Property
    Private m_ErrorMessage As String = ""
    ''' <summary>
    ''' If transaction is an error, retrieve the error message
    ''' </summary>
    Public Property TransactionErrorMessage() As String
        Get
            Return m_ErrorMessage
        End Get
        Set(ByVal value As String)
            If Not IsNothing(value) Then m_ErrorMessage = value.Trim.ToUpper
        End Set
    End Property
    Private m_ErrorCode As String = ""
    ''' <summary>
    ''' If transaction is an error, retrieve the error code
    ''' </summary>
    Public Property TransactionErrorCode() As String
        Get
            Return m_ErrorCode
        End Get
        Set(ByVal value As String)
            If Not IsNothing(value) Then m_ErrorCode = value.Trim
        End Set
    End Property

    Private m_Response As System.Xml.XmlDocument = New System.Xml.XmlDocument
    Public Property XMLResponse() As System.Xml.XmlDocument
        Get
            Return m_Response
        End Get
        Set(ByVal value As System.Xml.XmlDocument)
            If Not IsNothing(value) Then m_Response = value
        End Set
    End Property


End Class
