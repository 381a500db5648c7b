Option Explicit On
Option Strict On

''' <summary>
''' Pickup request details: contact name and phone, package counts, package location, estimated
''' weight and the pickup address. The setters tidy values as they are set. Text is trimmed and
''' upper-cased, negative counts and weights are rejected, and phone values keep only their digits.
''' </summary>
Public Class _ScheduleChangeBase

#Region "Fields"

   Private _primaryAddress As New AddressRecord
   Private _firstName As String = ""
   Private _lastName As String = ""
   Private _phoneNumber As String = ""
   Private _phoneExtension As String = ""
   Private _estimatedWeight As Integer = 0
   ''' <summary>
   ''' Until set, the package location defaults to MailRoom.
   ''' </summary>
   Private _location As USPSCarrierPickupService.PackageLocations = USPSCarrierPickupService.PackageLocations.MailRoom
   Private _specialInstructions As String = ""
   Private _packageCountExpressMail As Integer = 0
   Private _packageCountPriorityMail As Integer = 0
   Private _packageCountInternationalMail As Integer = 0
    Private _packageCountOtherPackages As Integer = 0

#End Region

#Region "Methods"

   ''' <summary>
   ''' Only the address, the names and the special instructions go through SanitizeInput. Phone
   ''' values are already reduced to digits by CleanPhone, and the counts, weight and location are
   ''' not touched.
   ''' </summary>
   Friend Sub Normalize()

      _primaryAddress.Normalize()
      ServiceUtilities.SanitizeInput(_firstName)
      ServiceUtilities.SanitizeInput(_lastName)
      ServiceUtilities.SanitizeInput(_specialInstructions)

   End Sub

   ''' <summary>
   ''' The address is copied through its own Duplicate, so the copy does not share the
   ''' AddressRecord. Every other field is a string, Integer or enum value, so plain assignment is
   ''' enough.
   ''' </summary>
   Friend Function Duplicate() As _ScheduleChangeBase

      Dim newScheduleChangeRecord As New _ScheduleChangeBase

      newScheduleChangeRecord._primaryAddress = _primaryAddress.Duplicate
      newScheduleChangeRecord._firstName = _firstName
      newScheduleChangeRecord._lastName = _lastName
      newScheduleChangeRecord._packageCountInternationalMail = _packageCountInternationalMail
      newScheduleChangeRecord._packageCountPriorityMail = _packageCountPriorityMail
      newScheduleChangeRecord._packageCountOtherPackages = _packageCountOtherPackages
      newScheduleChangeRecord._packageCountExpressMail = _packageCountExpressMail
      newScheduleChangeRecord._location = _location
      newScheduleChangeRecord._phoneExtension = _phoneExtension
      newScheduleChangeRecord._phoneNumber = _phoneNumber
      newScheduleChangeRecord._specialInstructions = _specialInstructions
      newScheduleChangeRecord._estimatedWeight = _estimatedWeight

      Return newScheduleChangeRecord

   End Function

#End Region

#Region "Properties"

   Public Overloads Property PackageCountOtherPackages() As Integer
      Get
         Return _packageCountOtherPackages
      End Get
      Set(ByVal Value As Integer)
         ' A negative value is ignored and the previous count is kept, so a count never drops
         ' below zero. Zero is accepted.
         If Not IsNothing(Value) AndAlso Value >= 0 Then _packageCountOtherPackages = Value
      End Set
   End Property

   Public Overloads Property PackageCountInternationalMail() As Integer
      Get
         Return _packageCountInternationalMail
      End Get
      Set(ByVal Value As Integer)
         If Not IsNothing(Value) AndAlso Value >= 0 Then _packageCountInternationalMail = Value
      End Set
   End Property

   Public Overloads Property PackageCountPriorityMail() As Integer
      Get
         Return _packageCountPriorityMail
      End Get
      Set(ByVal Value As Integer)
         If Not IsNothing(Value) AndAlso Value >= 0 Then _packageCountPriorityMail = Value
      End Set
   End Property

   Public Overloads Property PackageCountExpressMail() As Integer
      Get
         Return _packageCountExpressMail
      End Get
      Set(ByVal Value As Integer)
         If Not IsNothing(Value) AndAlso Value >= 0 Then _packageCountExpressMail = Value
      End Set
   End Property

   ''' <summary>
   ''' Represents additional information to assist in locating the pickup from the stated location.
   ''' </summary>
   Public Overloads Property SpecialInstructions() As String
      Get
         Return _specialInstructions
      End Get
      Set(ByVal value As String)
         If Not IsNothing(value) Then
            _specialInstructions = value.Trim().ToUpper()
         End If
      End Set
   End Property

   ''' <summary>
   ''' Represents the location where the package should be left by the user to pickup at the desired pick up address.
   ''' </summary>
   Public Overloads Property PackageLocation() As USPSCarrierPickupService.PackageLocations
      Get
         Return _location
      End Get
      Set(ByVal Value As USPSCarrierPickupService.PackageLocations)
         ' IsNothing returns False for a value type, so every enum value passes the guard. Values
         ' outside the named members are stored as given.
         If Not IsNothing(Value) Then _location = Value
      End Set
   End Property

   ''' <summary>
   ''' Represents the estimated pick up weight, in pounds.
   ''' </summary>
   Public Overloads Property EstimatedWeight() As Integer
      Get
         Return _estimatedWeight
      End Get
      Set(ByVal Value As Integer)
         ' The weight is in whole pounds. A negative value is ignored and the previous weight is
         ' kept.
         If Not IsNothing(Value) AndAlso Value >= 0 Then _estimatedWeight = Value
      End Set
   End Property

   ''' <summary>
   ''' Represents the primary contact phone extension of the user or organization associated with the delivery address.
   ''' </summary>
   Public Overloads Property PhoneExtension() As String
      Get
         Return _phoneExtension
      End Get
      Set(ByVal Value As String)
         ' The extension keeps only its digits, at any length, with no formatting. Nothing stores
         ' "", unlike the text setters, which keep the previous value.
         _phoneExtension = CleanPhone(Value, False)
      End Set
   End Property

   ''' <summary>
   ''' Represents the primary contact phone number of the user or organization associated with the delivery address..
   ''' </summary>
   Public Overloads Property PhoneNumber() As String
      Get
         Return _phoneNumber
      End Get
      Set(ByVal Value As String)
         ' The number is stored only when exactly ten digits remain. Otherwise "" is stored, which
         ' clears any earlier number.
         _phoneNumber = CleanPhone(Value, True)
      End Set
   End Property

   ''' <summary>
   ''' Strips every non-digit character, then formats the result when AddParentheses is set. For
   ''' example, "555.012.3456" becomes "(555) 012-3456". "+1 555 012 3456" leaves eleven digits and
   ''' so returns "".
   ''' </summary>
   Private Function CleanPhone(ByVal phone As String, Optional ByVal AddParentheses As Boolean = True) As String
      Dim validChars As String = ""
      Dim y As Integer

      If IsNothing(phone) Then Return ""

      For y = 0 To phone.Length - 1
         ' Char.IsDigit accepts any Unicode decimal digit, not only 0 to 9.
         If Char.IsDigit(phone.Chars(y)) Then validChars += phone.Chars(y)
      Next

      If AddParentheses Then
         If validChars.Length = 10 Then
            Return "(" & validChars.Substring(0, 3) & ") " & validChars.Substring(3, 3) & "-" & validChars.Substring(6, 4)
         Else
            Return ""
         End If
      End If

      Return validChars
   End Function

   ''' <summary>
   ''' This represents the last name, or family, of the user or organization associated with the delivery address.
   ''' </summary>
   Public Overloads Property LastName() As String
      Get
         Return _lastName
      End Get
      Set(ByVal value As String)
         If Not IsNothing(value) Then
            _lastName = value.Trim().ToUpper()
         End If
      End Set
   End Property

   ''' <summary>
   ''' This represents the first name, or given name, of the user or organization associated with the delivery address.
   ''' </summary>
   Public Overloads Property FirstName() As String
      Get
         Return _firstName
      End Get
      Set(ByVal value As String)
         If Not IsNothing(value) Then
            _firstName = value.Trim().ToUpper()
         End If
      End Set
   End Property

   ''' <summary>
   ''' This property is not part of the public interface of this class.
   ''' </summary>
   Friend ReadOnly Property BaseAddressRecord() As AddressRecord
      Get
         ' Returns the live address record, not a copy. Changes made through it change this
         ' request.
         Return _primaryAddress
      End Get
   End Property

   ''' <summary>
   ''' The urbanization is only used for Puerto Rican addresses and specifies the exact location within the designated municipality or city to which delivery addresses belong. If more than one Urbanization name exists within a ZIP™ Code, then the Urbanization is used to association a Street Address to a City. If there is only one Urbanization per ZIP™ Code, then the Urbanization option is labeled “Ignore urbanization” in the Pick up Address screen. It is strongly recommended that a Urbanization be included for all Puerto Rico addresses for best results when viewing this address in the software. In contrast, Street Addresses located in the United States should not have any Urbanizations specified because it will generate errors. This is the spelling of the Urbanization and must be a valid Puerto Rico Urbanization.
   ''' </summary>
   Public Overloads Property Urbanization() As String
      Get
         Return _primaryAddress.Urbanization
      End Get
      Set(ByVal Value As String)
         ' Tidying happens in AddressRecord: Nothing is ignored, and other values are trimmed and
         ' upper-cased.
         _primaryAddress.Urbanization = Value
      End Set
   End Property

   ''' <summary>
   ''' The company name of the organization associated with delivery address or company name, used by the business at the delivery address.
   ''' </summary>
   Public Overloads Property Company() As String
      Get
         Return _primaryAddress.Company
      End Get
      Set(ByVal Value As String)
         _primaryAddress.Company = Value
      End Set
   End Property

   ''' <summary>
   ''' This is the five-digit ZIP™ Code of the address.
   ''' </summary>
   Public Overloads Property Zip5() As String
      Get
         Return _primaryAddress.Zip5
      End Get
      Set(ByVal Value As String)
         ' A nine-digit value assigned here also sets Zip4 (see AddressRecord.ParseCombinedZip).
         _primaryAddress.Zip5 = Value
      End Set
   End Property

   ''' <summary>
   ''' The four-digit code that allows greater delivery precision for the United States Postal Service. Required for Business Reply Mail Accounts and optional for other eligible mailers.
   ''' </summary>
   Public Overloads Property Zip4() As String
      Get
         Return _primaryAddress.Zip4
      End Get
      Set(ByVal Value As String)
         _primaryAddress.Zip4 = Value
      End Set
   End Property

   ''' <summary>
   ''' The two-letter state code of the address.  For a complete list of coded abbreviations, see publication 65.
   ''' </summary>
   Public Overloads Property State() As String
      Get
         Return _primaryAddress.State
      End Get
      Set(ByVal Value As String)
         _primaryAddress.State = Value
      End Set
   End Property

   ''' <summary>
   ''' This is the city or other dependent location of the address.  City names should be spelled alphabetically, not abbreviated. Please see the alphabetical city spellings in the USPS Address Information System Products brochure, Publication 65, of acceptable shortened alphabetical city spellings. 
   ''' </summary>
   Public Overloads Property City() As String
      Get
         Return _primaryAddress.City
      End Get
      Set(ByVal Value As String)
         _primaryAddress.City = Value
      End Set
   End Property

   ''' <summary>
   ''' This is the suite number or unit number, if present, associated as part of the address. When provided, the suite or apartment number improves the likelihood of accurate delivery. It is suggested to include system indicia like “Suite” or “Apt.” before the suite designation.
   ''' </summary>
   Public Overloads Property SuiteOrApartment() As String
      Get
         Return _primaryAddress.SuiteOrApartment
      End Get
      Set(ByVal Value As String)
         _primaryAddress.SuiteOrApartment = Value
      End Set
   End Property

   ''' <summary>
   ''' Street Number and Street Name of the address. This is where the postal worker places the item to deliver it to the address. It is suggested to include system indicia like “Street”, “North”, and “Southwest” before or after the street name
   ''' </summary>
   Public Overloads Property StreetAddress() As String
      Get
         Return _primaryAddress.StreetAddress
      End Get
      Set(ByVal Value As String)
          _primaryAddress.StreetAddress = Value
      End Set
  End Property

#End Region

End Class
