' Decides whether the library is unlocked, either from a license key or from an encrypted date
' kept in the registry value "KEY" under a path in HKLM. ValidateKey tries the key first: a
' matching hash unlocks the library and turns rechecks off. Otherwise a registry date under 30
' days old unlocks it in trial mode, with rechecks left on. RevalidateLicense then rechecks the
' registry on every fifth call in trial mode and relocks when the date is missing, expired, ahead
' of now or unreadable. IsDLLUnlocked reports the current state.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Threading
Imports Microsoft.Win32
Imports System.Security.Cryptography

Friend Class LicenseValidator

#Region "Constants"
    Private Const PR_XML_ASSEMBLY_REFERENCE As String = "PR.xml"
    Private Const PU_XML_ASSEMBLY_REFERENCE As String = "PU.xml"
#End Region

#Region "Members"
    ''' <summary>
    ''' True means trial mode, in which RevalidateLicense keeps rechecking; only a hash-verified key
    ''' sets it False.
    ''' </summary>
    Private m_EnableEvaluations As Boolean = True
    Private m_UnlockDLL As Boolean = False
    ''' <summary>
    ''' Counts RevalidateLicense calls in trial mode and goes back to 0 at each fifth call.
    ''' </summary>
    Private m_ConsecutiveCalls As Integer = 0
    ''' <summary>
    ''' Only RevalidateLicense takes this lock.
    ''' </summary>
    Private m_ThreadLock As Mutex = New Mutex
    Private m_ToolRegistryPath As String
    ''' <summary>
    ''' Base64 text whose decoded ASCII is appended to the key's first part before hashing.
    ''' </summary>
    Private m_HashAddition As String
#End Region

#Region "Methods"
    Public Sub New(ByVal HashAddition As String, ByVal RegistryPath As String)
        m_ToolRegistryPath = RegistryPath
        m_HashAddition = HashAddition
    End Sub

    Friend Sub RevalidateLicense()
        m_ThreadLock.WaitOne()
        Try
            If m_UnlockDLL AndAlso m_EnableEvaluations Then
                m_ConsecutiveCalls += 1
                ' Calls 1 to 4 only count; call 5 resets the counter and rereads the registry, so
                ' a registry change is noticed within five calls.
                If m_ConsecutiveCalls Mod 5 = 0 Then
                    m_ConsecutiveCalls = 0
                    Dim LicenseRegistry As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(m_ToolRegistryPath, False)

                    If IsNothing(LicenseRegistry) Then 'registry no longer exists.  Deny access since key wasn't found
                        m_EnableEvaluations = True
                        m_UnlockDLL = False
                    Else
                        Dim LicenseKey As String
                        LicenseKey = CType(LicenseRegistry.GetValue("KEY"), String)
                        If LicenseKey = "" Then
                            m_EnableEvaluations = True
                            m_UnlockDLL = False
                        ElseIf Date.Now > Convert.ToDateTime(DecryptData(LicenseKey)).AddDays(30) Then
                            m_UnlockDLL = False
                            m_EnableEvaluations = True
                        ElseIf Date.Now < Convert.ToDateTime(DecryptData(LicenseKey)) Then 'registry was reset to back to verify
                            m_UnlockDLL = False
                            m_EnableEvaluations = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            m_UnlockDLL = False
            m_EnableEvaluations = True
        Finally
            m_ThreadLock.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Reads the embedded resource "&lt;assembly name&gt;.&lt;AssemblyReference&gt;" into
    ''' EncryptionKey. On any failure, such as a missing resource, the error is swallowed and
    ''' EncryptionKey is left unchanged.
    ''' </summary>
    Private Sub InitializeEncryptionKey(ByRef EncryptionKey As String, ByVal AssemblyReference As String)
        Try
            Dim AssemblyName As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.ToString
            Dim tempStream As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(AssemblyName & "." & AssemblyReference)
            Dim tempStreamReader As New IO.StreamReader(tempStream)
            EncryptionKey = tempStreamReader.ReadToEnd()
            tempStreamReader.Close()
        Catch ex As Exception
        End Try
    End Sub

    Friend ReadOnly Property IsDLLUnlocked As Boolean
        Get
            Return m_UnlockDLL
        End Get
    End Property

    Friend Function ValidateKey(ByVal LicenseKey As String) As Boolean
        Dim HashProvider As SHA1CryptoServiceProvider = New SHA1CryptoServiceProvider
        ' The state is reset first, so a failing call removes any earlier unlock.
        m_EnableEvaluations = True 'will be disabled upon successful verification
        m_UnlockDLL = False
        Try
            If IsNothing(LicenseKey) Then
                Return False
            End If
            LicenseKey = LicenseKey.Trim
            If LicenseKey = "" Then
                Return False
            End If
            Dim SplitData As String()
            ' Exactly two parts are needed, so "a_b_c" skips the hash check.
            SplitData = LicenseKey.Split("_"c)

            ' Base64 of SHA1 over the UTF-8 bytes of part one plus the decoded addition must equal
            ' part two exactly, including case.
            If SplitData.Length = 2 AndAlso Convert.ToBase64String(HashProvider.ComputeHash(System.Text.Encoding.UTF8.GetBytes(SplitData(0) & System.Text.Encoding.ASCII.GetString(Convert.FromBase64String(m_HashAddition))))) = SplitData(1) Then
                m_EnableEvaluations = False 'legit key.  disable all checks
                m_UnlockDLL = True 'unlock the DLL

            Else
                '!!!Check if we need to stream for 30 days!!! 
                Dim LicenseRegistry As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(m_ToolRegistryPath, False)

                ' A registry date ahead of now passes here; RevalidateLicense relocks it at its
                ' next check.
                If Not IsNothing(LicenseRegistry) Then
                    Dim RegKey As String
                    RegKey = CType(LicenseRegistry.GetValue("KEY"), String)
                    If RegKey <> "" Then
                        If Date.Now < Convert.ToDateTime(DecryptData(RegKey)).AddDays(30) Then
                            m_UnlockDLL = True
                            m_EnableEvaluations = True
                        End If
                    End If
                End If

            End If


        Catch ex As Exception
            m_EnableEvaluations = True
            m_UnlockDLL = False

        End Try
        Return m_UnlockDLL
    End Function

    ''' <summary>
    ''' RSA-decrypts Base64 input with PKCS#1 v1.5 padding (False means no OAEP), using the key XML
    ''' from PR.xml. A failed resource load makes FromXmlString throw, which the callers catch.
    ''' </summary>
    Private Function DecryptData(ByVal Key As String) As String
        Dim CryptProvider As New RSACryptoServiceProvider
        Dim RSAEncryptionKey As String

        InitializeEncryptionKey(RSAEncryptionKey, PR_XML_ASSEMBLY_REFERENCE)

        CryptProvider.FromXmlString(RSAEncryptionKey)

        Dim CryptedData As Byte()
        CryptedData = CryptProvider.Decrypt(Convert.FromBase64String(Key), False)

        Return System.Text.Encoding.ASCII.GetString(CryptedData)
    End Function

    ''' <summary>
    ''' Counterpart of DecryptData: it encrypts ASCII text with the key XML from PU.xml and returns
    ''' Base64.
    ''' </summary>
    Private Function EncryptData(ByVal Key As String) As String
        Dim CryptProvider As New RSACryptoServiceProvider
        Dim RSAEncryptionKey As String

        InitializeEncryptionKey(RSAEncryptionKey, PU_XML_ASSEMBLY_REFERENCE)

        CryptProvider.FromXmlString(RSAEncryptionKey)

        Dim CryptedData As Byte()
        CryptedData = CryptProvider.Encrypt(System.Text.Encoding.ASCII.GetBytes(Key), False)
        Return Convert.ToBase64String(CryptedData)
    End Function

#End Region

End Class
