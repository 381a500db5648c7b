' Groups the shared helpers: date formatting, digit extraction, delimiter splitting, regex checks
' for ZIP, phone and email text, XML escaping, and HTTP sending. Each send helper takes a
' TransactionContext. It does nothing if IsError is already set, sends RequestBody, and on success
' parses the reply into XMLResponse. On failure it sets IsError, a fixed message and an empty
' document. Proxy and RequestTimeoutMs are module-level, so every request in the process shares
' them.
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Xml
Imports System.Net
Imports System.Text.RegularExpressions

Friend Module ServiceUtilities
#Region "Constants"
    ''' <summary>
    ''' Anchored only at the start, so "770581234" also matches and GetZip5 returns "77058"; the
    ''' trailing (?x) only switches on whitespace-ignoring mode for an empty remainder.
    ''' </summary>
    Private Const ZIP5_REGULAR_EXPRESSION As String = "^(\d{5})(?x)" ' has a 5 digit Zip Code 
    ''' <summary>
    ''' Anchored at both ends, so only exactly four digits match.
    ''' </summary>
    Private Const ZIP4_ADDON_REGULAR_EXPRESSION As String = "^(\d{4})(?x)$"
    Private Const ZIP5_DASH_ZIP4_REGULAR_EXPRESSION As String = "^(\d{5})-(\d{4})(?x)$" ' has a 5 digit Zip Code and a 4 digit Zip Code AddOn
    Private Const ZIP9_REGULAR_EXPRESSION As String = "^(\d{9})(?x)$" ' has a 9 digit Zip Code and no dashes
    ''' <summary>
    ''' Unanchored, so a match anywhere in the text counts. Callers pass IgnoreCase, so A-Z also
    ''' covers lowercase letters.
    ''' </summary>
    Private Const EMAIL_ADDRESS_REGULAR_EXPRESSION As String = "[A-Z0-9._%-]+@[A-Z0-9._%-]+\.[A-Z]{2,4}"
    ''' <summary>
    ''' Exactly ten digits, so "(123) 456-7890" fails until ExtractDigits reduces it to
    ''' "1234567890".
    ''' </summary>
    Private Const PHONE_NUMBER_REGULAR_EXPRESSION As String = "^(\d{10})(?x)$"
#End Region
    ''' <param name="SearchStartDate">MMyyyy</param>
    Friend Function FormatMonthYear(ByVal SearchStartDate As Date) As String
        If IsNothing(SearchStartDate) Then
            Return ""
        End If
        ' Gives a two-digit month followed by a four-digit year, always six characters.
        Return Format(SearchStartDate, "MMyyyy")
    End Function
    ''' <summary>
    ''' Converts the specifed date to a yyyyMMdd format date
    ''' </summary>
    ''' <param name="DateTimeValue">datetime object</param>
    Friend Function FormatCompactDate(ByVal DateTimeValue As Date) As String
        If IsNothing(DateTimeValue) Then
            Return ""
        End If
        ' Gives the four-digit year, two-digit month and two-digit day, always eight characters.
        Return Format(DateTimeValue, "yyyyMMdd")
    End Function
    ''' <summary>
    ''' Keeps each character for which Char.IsDigit is true, which includes non-ASCII decimal
    ''' digits. For example "(123) 456-7890" gives "1234567890", and Nothing gives "".
    ''' </summary>
    Friend Function ExtractDigits(ByVal StringVal As String) As String
        Dim ReturnVal As String = ""
        If IsNothing(StringVal) Then Return ReturnVal
        For intLen As Integer = 0 To StringVal.Length - 1
            If Char.IsDigit(StringVal.Chars(intLen)) Then
                ReturnVal &= StringVal.Chars(intLen)
            End If
        Next
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Gives the text before the first Delimiter, or the whole text when there is none, e.g.
    ''' "77058-1234" gives "77058" and "77058" gives "77058".
    ''' </summary>
    Friend Function LeftOf(ByVal StringVal As String, ByVal Delimiter As String) As String
        ' Throws on a Nothing StringVal; the search is ordinal, so culture does not affect it.
        Dim Position As Integer = StringVal.IndexOf(Delimiter, StringComparison.Ordinal)
        If Position < 0 Then Return StringVal
        Return StringVal.Substring(0, Position)
    End Function
    ''' <summary>
    ''' Gives the text after the first Delimiter, or the whole text when there is none, e.g.
    ''' "77058-1234" gives "1234" and "1234" gives "1234".
    ''' </summary>
    Friend Function RightOf(ByVal StringVal As String, ByVal Delimiter As String) As String
        Dim Position As Integer = StringVal.IndexOf(Delimiter, StringComparison.Ordinal)
        If Position < 0 Then Return StringVal
        ' Adds Delimiter.Length so a delimiter of several characters is skipped whole.
        Return StringVal.Substring(Position + Delimiter.Length)
    End Function

#Region "Regular Expressions"

    ''' <summary>
    ''' Checks to see if phone number is 10 digit format
    ''' </summary>
    Friend Function IsValidPhoneFormat(ByVal PhoneNumber As String) As Boolean
        Return Regex.IsMatch(PhoneNumber, PHONE_NUMBER_REGULAR_EXPRESSION)
    End Function
    Friend Function GetEmailAddress(ByVal EmailAddress As String) As String
        ' Gives the first match, or "" when none is found, because a failed Match converts to an
        ' empty string.
        Return Regex.Match(EmailAddress, EMAIL_ADDRESS_REGULAR_EXPRESSION, RegexOptions.IgnoreCase).ToString()
    End Function
    Friend Function IsValidEmailFormat(ByVal EmailAddress As String) As Boolean
        Return Regex.IsMatch(EmailAddress, EMAIL_ADDRESS_REGULAR_EXPRESSION, RegexOptions.IgnoreCase)
    End Function
    Friend Function GetValid9Zip(ByVal ZipNumber As String) As String
        ' Anchored at both ends, so only exactly nine digits are returned; anything else gives "".
        Return Regex.Match(ZipNumber, ZIP9_REGULAR_EXPRESSION).ToString()
    End Function
    Friend Function IsValid9ZipFormat(ByVal ZipNumber As String) As Boolean
        Return Regex.IsMatch(ZipNumber, ZIP9_REGULAR_EXPRESSION)
    End Function
    Friend Function GetValidZipDash4(ByVal ZipNumber As String) As String
        ' Gives the whole input when it is exactly five digits, a dash and four digits, and ""
        ' otherwise.
        Return Regex.Match(ZipNumber, ZIP5_DASH_ZIP4_REGULAR_EXPRESSION).ToString()
    End Function
    Friend Function IsValidZipDash4Format(ByVal ZipNumber As String) As Boolean
        Return Regex.IsMatch(ZipNumber, ZIP5_DASH_ZIP4_REGULAR_EXPRESSION)
    End Function
    Friend Function IsValidZip5(ByVal ZipNumber As String) As Boolean
        ' check for Zip Code with format like 99999
        Return Regex.IsMatch(ZipNumber, ZIP5_REGULAR_EXPRESSION)
    End Function
    Friend Function GetZip5(ByVal ZipNumber As String) As String
        ' Gives the first five digits even when more digits follow, since only the start is
        ' anchored.
        Return Regex.Match(ZipNumber, ZIP5_REGULAR_EXPRESSION).ToString()
    End Function
    Friend Function GetZip4(ByVal ZipNumber As String) As String
        ' Gives the input when it is exactly four digits, and "" otherwise.
        Return Regex.Match(ZipNumber, ZIP4_ADDON_REGULAR_EXPRESSION).ToString()
    End Function
    Friend Function IsValidZip4Format(ByVal ZipNumber As String) As Boolean
        ' check for Zip Code with format like 9999
        Return Regex.IsMatch(ZipNumber, ZIP4_ADDON_REGULAR_EXPRESSION)
    End Function
#End Region

    ''' <summary>
    ''' One instance shared by all three send helpers; a change here affects every later request.
    ''' </summary>
    Friend Proxy As New ProxySettings
    ''' <summary>
    ''' Applied as WebRequest.Timeout in each send helper; 60000 ms is 60 seconds.
    ''' </summary>
    Friend RequestTimeoutMs As Integer = 60000
    ''' <summary>
    ''' Sends a GET to the URL held in RequestBody. Any failure sets IsError, a fixed message and an
    ''' empty document, and the exception detail is dropped. Failures include a bad URL, a network
    ''' error, an HTTP error status (GetResponse throws) and a body that is not XML. Proxy settings
    ''' that fail ValidateProxy are an error with its message, and nothing is sent.
    ''' </summary>
    Friend Sub FetchUspsResponse(ByVal trans As TransactionContext)
        Dim ProxyMessage As String = ""
        ' Checked only when no earlier error exists; the TransactionErrorMessage setter uppercases
        ' the message.
        If Not trans.IsError AndAlso Not Proxy.ValidateProxy(ProxyMessage) Then
            trans.IsError = True
            trans.TransactionErrorMessage = ProxyMessage
        End If
        If Not trans.IsError Then
            Try
                ' A # in the request text is sent as %23, so it does not start a URL fragment.
                Dim HTTPReq As WebRequest = System.Net.WebRequest.Create(trans.RequestBody.ToString.Replace("#", "%23"))
                ' Set before GetResponse, which is the call this timeout limits.
                HTTPReq.Timeout = RequestTimeoutMs
                If Proxy.ProxyEnabled Then 'set proxy stuff if we are enabled
                    Dim mCreds As NetworkCredential
                    ' A domain-qualified credential is used only when a domain is set.
                    If Proxy.ProxyDomain <> "" Then
                        mCreds = New NetworkCredential(Proxy.ProxyID, Proxy.ProxyPassword, Proxy.ProxyDomain)
                    Else
                        mCreds = New NetworkCredential(Proxy.ProxyID, Proxy.ProxyPassword)
                    End If
                    Dim MyProxy As WebProxy
                    ' Port 0 uses the single-argument WebProxy constructor, which takes the
                    ' address as given.
                    If Proxy.ProxyPort <> 0 Then
                        MyProxy = New WebProxy(Proxy.ProxyAddress, Proxy.ProxyPort)
                    Else
                        MyProxy = New WebProxy(Proxy.ProxyAddress)
                    End If
                    MyProxy.Credentials = mCreds
                    HTTPReq.Proxy = MyProxy
                End If
                Dim StrReader As StreamReader
                StrReader = New StreamReader(HTTPReq.GetResponse.GetResponseStream)
                ' A body that is not XML makes LoadXml throw, which leads to the error path below.
                trans.XMLResponse.LoadXml(StrReader.ReadToEnd())
                StrReader.Close()
            Catch ex As Exception
                trans.IsError = True
                trans.TransactionErrorMessage = "ERROR COMMUNICATING WITH USPS"
                ' Replaces the document so that no partly loaded content remains after a failure.
                trans.XMLResponse = New XmlDocument

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Posts RequestBody as a form-encoded body to url. Unlike FetchUspsResponse, it does not call
    ''' ValidateProxy, and it applies the proxy whenever the proxy is enabled.
    ''' </summary>
    Friend Sub PostUpsRequest(ByVal trans As TransactionContext, ByVal url As String)
        If Not trans.IsError Then
            Try
                Dim HTTPReq As WebRequest = System.Net.WebRequest.Create(url)
                HTTPReq.Timeout = RequestTimeoutMs

                HTTPReq.Method = "POST"
                ' Set before GetRequestStream is called.
                HTTPReq.ContentLength = trans.RequestBody.ToString.Length
                HTTPReq.ContentType = "application/x-www-form-urlencoded"

                If Proxy.ProxyEnabled Then 'set proxy stuff if we are enabled
                    Dim mCreds As NetworkCredential
                    If Proxy.ProxyDomain <> "" Then
                        mCreds = New NetworkCredential(Proxy.ProxyID, Proxy.ProxyPassword, Proxy.ProxyDomain)
                    Else
                        mCreds = New NetworkCredential(Proxy.ProxyID, Proxy.ProxyPassword)
                    End If
                    Dim MyProxy As WebProxy
                    If Proxy.ProxyPort <> 0 Then
                        MyProxy = New WebProxy(Proxy.ProxyAddress, Proxy.ProxyPort)
                    Else
                        MyProxy = New WebProxy(Proxy.ProxyAddress)
                    End If
                    MyProxy.Credentials = mCreds
                    HTTPReq.Proxy = MyProxy
                End If

                ' Writing and closing the request stream before GetResponse completes the body.
                Dim sw As StreamWriter = New StreamWriter(HTTPReq.GetRequestStream())
                sw.Write(trans.RequestBody.ToString)
                sw.Close()

                Dim StrReader As StreamReader
                StrReader = New StreamReader(HTTPReq.GetResponse.GetResponseStream)
                trans.XMLResponse.LoadXml(StrReader.ReadToEnd())
                StrReader.Close()
            Catch ex As Exception
                trans.IsError = True
                ' The message is fixed, and the exception detail is dropped.
                trans.TransactionErrorMessage = "ERROR COMMUNICATING WITH UPS"
                trans.XMLResponse = New XmlDocument

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Same steps as PostUpsRequest; only the failure message differs.
    ''' </summary>
    Friend Sub PostDhlRequest(ByVal trans As TransactionContext, ByVal url As String)
        If Not trans.IsError Then
            Try
                Dim HTTPReq As WebRequest = System.Net.WebRequest.Create(url)
                HTTPReq.Timeout = RequestTimeoutMs

                HTTPReq.Method = "POST"
                HTTPReq.ContentLength = trans.RequestBody.ToString.Length
                HTTPReq.ContentType = "application/x-www-form-urlencoded"

                If Proxy.ProxyEnabled Then 'set proxy stuff if we are enabled
                    Dim mCreds As NetworkCredential
                    If Proxy.ProxyDomain <> "" Then
                        mCreds = New NetworkCredential(Proxy.ProxyID, Proxy.ProxyPassword, Proxy.ProxyDomain)
                    Else
                        mCreds = New NetworkCredential(Proxy.ProxyID, Proxy.ProxyPassword)
                    End If
                    Dim MyProxy As WebProxy
                    If Proxy.ProxyPort <> 0 Then
                        MyProxy = New WebProxy(Proxy.ProxyAddress, Proxy.ProxyPort)
                    Else
                        MyProxy = New WebProxy(Proxy.ProxyAddress)
                    End If
                    MyProxy.Credentials = mCreds
                    HTTPReq.Proxy = MyProxy
                End If

                Dim sw As StreamWriter = New StreamWriter(HTTPReq.GetRequestStream())
                sw.Write(trans.RequestBody.ToString)
                sw.Close()

                Dim StrReader As StreamReader
                StrReader = New StreamReader(HTTPReq.GetResponse.GetResponseStream)
                trans.XMLResponse.LoadXml(StrReader.ReadToEnd())
                StrReader.Close()
            Catch ex As Exception
                trans.IsError = True
                trans.TransactionErrorMessage = "ERROR COMMUNICATING WITH DHL"
                trans.XMLResponse = New XmlDocument

            End Try

        End If
    End Sub

    Friend Function GetAssemblyVersion() As String
        ' Joins the file's product major and minor parts with a dot; for example parts 3 and 2
        ' give "3.2".
        Return FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductMajorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductMinorPart
    End Function

    ''' <summary>
    ''' Reverses EscapeXml's five entities, "&amp;amp;" last, so "&amp;amp;lt;" gives "&amp;lt;" back.
    ''' Null gives an empty string.
    ''' </summary>
    Friend Function UnescapeXml(ByVal StringToCheck As String) As String
        If IsNothing(StringToCheck) Then Return ""
        StringToCheck = StringToCheck.Replace("&lt;", "<")
        StringToCheck = StringToCheck.Replace("&gt;", ">")
        StringToCheck = StringToCheck.Replace("&apos;", "'")
        StringToCheck = StringToCheck.Replace("&quot;", """")
        StringToCheck = StringToCheck.Replace("&amp;", "&")
        Return StringToCheck
    End Function

    ''' <summary>
    ''' Turns &amp; into a space and removes &lt; and &gt;, so "A&amp;B &lt;C&gt;" gives "A B C";
    ''' Nothing is left as it is.
    ''' </summary>
    Friend Sub SanitizeInput(ByRef str As String)
        If Not IsNothing(str) Then
            str = str.Replace("&", " ")
            str = str.Replace("<", "")
            str = str.Replace(">", "")
        End If
    End Sub
    ''' <summary>
    ''' Does exactly what SanitizeInput does.
    ''' </summary>
    Friend Sub SanitizeInputFields(ByRef str As String)
        If Not IsNothing(str) Then
            str = str.Replace("&", " ")
            str = str.Replace("<", "")
            str = str.Replace(">", "")
        End If
    End Sub
    ''' <summary>
    ''' &amp; is replaced first so the entities added afterwards are not escaped again: "a&lt;b"
    ''' gives "a&amp;lt;b", not "a&amp;amp;lt;b".
    ''' </summary>
    Friend Sub EscapeXml(ByRef str As String)
        If Not IsNothing(str) Then
            str = str.Replace("&", "&amp;")
            str = str.Replace("<", "&lt;")
            str = str.Replace(">", "&gt;")
            str = str.Replace("'", "&apos;")
            str = str.Replace("""", "&quot;")
        End If

    End Sub
End Module
