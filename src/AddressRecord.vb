' Holds one postal address as eight string fields, each starting as an empty string. The setters
' ignore Nothing and store other values trimmed and uppercased. The Zip5 and Zip4 setters instead
' send their input through ParseCombinedZip, so one combined ZIP value can fill both ZIP fields.
' Duplicate makes a field-by-field copy, Normalize runs every field through
' ServiceUtilities.SanitizeInput, and IsEmpty tests whether all fields are blank.
Option Explicit On
Option Strict On

Friend Class AddressRecord

#Region "Fields"
   Private _address As String = ""
   Private _addressApartment As String = ""
   Private _addressCity As String = ""
   Private _addressState As String = ""
   Private _addressZip As String = ""
   Private _addressZip4 As String = ""
   Private _firmName As String = ""
   Private _urbanization As String = ""

#End Region

#Region "Methods"

   ''' <summary>
   ''' Copies the fields directly rather than through the setters, so no re-trimming, uppercasing or
   ''' ZIP splitting happens. The copy matches the source exactly.
   ''' </summary>
   Friend Function Duplicate() As AddressRecord
      Dim newAddressRecord As New AddressRecord()
      newAddressRecord._address = _address
      newAddressRecord._addressApartment = _addressApartment
      newAddressRecord._addressCity = _addressCity
      newAddressRecord._addressState = _addressState
      newAddressRecord._addressZip = _addressZip
      newAddressRecord._addressZip4 = _addressZip4
      newAddressRecord._firmName = _firmName
      newAddressRecord._urbanization = _urbanization
      Return newAddressRecord
   End Function

   ''' <summary>
   ''' Covers the same eight fields as Duplicate and IsEmpty. A new field has to be added to all
   ''' three methods to be copied, sanitized and tested.
   ''' </summary>
   Friend Sub Normalize()

      ServiceUtilities.SanitizeInput(_address)
      ServiceUtilities.SanitizeInput(_addressApartment)
      ServiceUtilities.SanitizeInput(_addressCity)
      ServiceUtilities.SanitizeInput(_addressState)
      ServiceUtilities.SanitizeInput(_addressZip)
      ServiceUtilities.SanitizeInput(_firmName)
      ServiceUtilities.SanitizeInput(_addressZip4)
      ServiceUtilities.SanitizeInput(_urbanization)

   End Sub

   Friend Function IsEmpty() As Boolean
      ' True only when all eight fields equal the empty string. A single space in any field makes
      ' the record non-empty, though values stored through the setters are trimmed.
      If _address = "" AndAlso _addressApartment = "" AndAlso _addressCity = "" AndAlso _addressState = "" AndAlso _firmName = "" AndAlso _addressZip = "" AndAlso Me.Zip4 = "" AndAlso _urbanization = "" Then
         Return True
      End If
      Return False
   End Function

   ''' <summary>
   ''' Sets the company of the address. The company name of the organization associated with delivery address or company name, used by the business at the delivery address.
   ''' </summary>
   Public Overloads Property Company() As String
      Get
         Return _firmName
      End Get
      Set(ByVal value As String)
         ' A Nothing value leaves the previous company unchanged. Otherwise " acme inc " is stored
         ' as "ACME INC".
         If Not IsNothing(value) Then
            _firmName = value.Trim().ToUpper()
         End If
      End Set
   End Property

   ''' <summary>
   ''' The combined forms are checked first, and each of them writes both outputs. Only when neither
   ''' matches does returnZip4 decide which single output is written; the other output keeps its
   ''' current value. Input that fails validation is not rejected but is stored trimmed.
   ''' </summary>
   Private Sub ParseCombinedZip(ByRef inZip As String, ByRef outZip5 As String, ByRef outZip4 As String, ByVal returnZip4 As Boolean)
      If ServiceUtilities.IsValidZipDash4Format(inZip) Then
         outZip5 = ServiceUtilities.LeftOf(inZip, "-")
         ' Starting at index 6 skips the five ZIP digits and the separator at index 5. For
         ' example, "12345-6789" yields "6789".
         outZip4 = inZip.Substring(6, 4)
      ElseIf ServiceUtilities.IsValid9ZipFormat(inZip) Then
         ' For an undelimited nine-character value such as "123456789", this gives "12345" for
         ' Zip5 and "6789" for Zip4.
         outZip5 = inZip.Substring(0, 5)
         outZip4 = inZip.Substring(5, 4)
      Else
         If returnZip4 = False Then
            If ServiceUtilities.IsValidZip5(inZip) Then
               outZip5 = ServiceUtilities.LeftOf(inZip, "-")
            Else
               outZip5 = inZip.Trim()
            End If
         Else
            If ServiceUtilities.IsValidZip4Format(inZip) Then
               outZip4 = ServiceUtilities.RightOf(inZip, "-")
            Else
               outZip4 = inZip.Trim()
            End If
         End If
      End If
   End Sub

   ''' <summary>
   ''' Sets the five-digit ZIP™ Code of the address.
   ''' </summary>
   Public Overloads Property Zip5() As String
      Get
         Return _addressZip
      End Get
      Set(ByVal value As String)
         If Not IsNothing(value) Then
            ' Both backing fields are passed by reference, so setting Zip5 to a combined value
            ' such as "12345-6789" also overwrites Zip4.
            ParseCombinedZip(value, _addressZip, _addressZip4, False)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Represents the four-digit code that allows greater delivery precision for the United States Postal Service.
   ''' </summary>
   Public Overloads Property Zip4() As String
      Get
         Return _addressZip4
      End Get
      Set(ByVal value As String)
         If Not IsNothing(value) Then
            ' A combined value assigned here also replaces Zip5. Unlike the other setters, ZIP
            ' values are trimmed but never uppercased.
            ParseCombinedZip(value, _addressZip, _addressZip4, True)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Represents the State of the address.
   ''' </summary>
   Public Overloads Property State() As String
      Get
         Return _addressState
      End Get
      Set(ByVal value As String)
         If Not IsNothing(value) Then
            _addressState = value.Trim().ToUpper()
         End If
      End Set
   End Property

   ''' <summary>
   ''' Represents the city or other dependent location of the address.
   ''' </summary>
   Public Overloads Property City() As String
      Get
         Return _addressCity
      End Get
      Set(ByVal value As String)
         If Not IsNothing(value) Then
            _addressCity = value.Trim().ToUpper()
         End If
      End Set
   End Property

   ''' <summary>
   ''' Sets the suite number or unit number.
   ''' </summary>
   Public Overloads Property SuiteOrApartment() As String
      Get
         Return _addressApartment
      End Get
      Set(ByVal value As String)
         If Not IsNothing(value) Then
            _addressApartment = value.Trim().ToUpper()
         End If
      End Set
   End Property

   ''' <summary>
   ''' Represents the street number and name of the address.
   ''' </summary>
   Public Overloads Property StreetAddress() As String
      Get
         Return _address
      End Get
      Set(ByVal value As String)
         If Not IsNothing(value) Then
            _address = value.Trim().ToUpper()
         End If
      End Set
   End Property

   Public Overloads Property Urbanization() As String
      Get
         Return _urbanization
      End Get

      Set(ByVal value As String)
         If Not IsNothing(value) Then
            _urbanization = value.Trim().ToUpper()
         End If
      End Set
   End Property


#End Region

End Class
