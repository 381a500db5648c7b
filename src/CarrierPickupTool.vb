' Holds the results of carrier-pickup schedule, inquiry and change transactions as three read-only
' response classes. Each class keeps Friend fields that code elsewhere in the assembly fills, such
' as CarrierPickupInquiryRecord.ToInquiryResponse, and exposes them through public read-only
' properties, so callers can read a result but not alter it. Address, contact, weight and
' package-count properties all read through to one _ScheduleChangeBase instance, created with each
' response. The request and response XML text are kept next to the extracted values.
Imports System
Imports Microsoft.Win32

#Region "Response Classes"
''' <summary>
''' Result of a schedule transaction; of the three response classes, only this one carries a carrier
''' code.
''' </summary>
Public Class CarrierPickupScheduleResponse
    ''' <summary>
    ''' Starts empty, and PickupDayOfWeek returns it as stored, without parsing or checking.
    ''' </summary>
    Friend _pickupDayOfWeek As String = ""
    Public ReadOnly Property PickupDayOfWeek() As String
        Get
            Return _pickupDayOfWeek
        End Get
    End Property
    ''' <summary>
    ''' Created with each response, so every read-through property below works before anything is
    ''' filled in and returns the base instance's defaults until then.
    ''' </summary>
    Friend _scheduleChange As New _ScheduleChangeBase
    ''' <summary>
    ''' Starts False, so a response counts as failed unless the code filling it marks it successful;
    ''' check this before trusting the other values.
    ''' </summary>
    Friend _transactionSuccessful As Boolean = False
    Public ReadOnly Property TransactionSuccessful() As Boolean
        Get
            Return _transactionSuccessful
        End Get
    End Property
    ''' <summary>
    ''' Starts empty and is returned exactly as stored.
    ''' </summary>
    Friend _transactionErrorMessage As String = ""
    Public ReadOnly Property TransactionErrorMessage() As String
        Get
            Return _transactionErrorMessage
        End Get
    End Property
    ''' <summary>
    ''' Returned as stored, with no trimming or case change here, unlike the record classes'
    ''' setters, which trim and uppercase.
    ''' </summary>
    Friend _confirmationNumber As String = ""
    Public ReadOnly Property ConfirmationNumber() As String
        Get
            Return _confirmationNumber
        End Get
    End Property
    ''' <summary>
    ''' Kept as text rather than a Date, so no parsing or culture rules apply here.
    ''' </summary>
    Friend _pickupDate As String = ""
    Public ReadOnly Property PickupDate() As String
        Get
            Return _pickupDate
        End Get
    End Property
    ''' <summary>
    ''' Raw carrier code; CarrierCodeSymbol returns it unchanged and CarrierCodeFriendlyName maps it
    ''' to a word.
    ''' </summary>
    Friend _carrierCode As String = ""

    ''' <summary>
    ''' Maps "H", "R" and "C" to "HIGHWAY", "RURAL" and "CITY"; for example "R" gives "RURAL". An
    ''' empty or unlisted code gives "", because CarrierCodeRep starts empty and no Case matches.
    ''' </summary>
    Public ReadOnly Property CarrierCodeFriendlyName() As String
        Get
            Dim CarrierCodeRep As String = ""
            Select Case _carrierCode
                Case "H"
                    CarrierCodeRep = "HIGHWAY"
                Case "R"
                    CarrierCodeRep = "RURAL"
                Case "C"
                    CarrierCodeRep = "CITY"
            End Select
            Return CarrierCodeRep
        End Get
    End Property
    Public ReadOnly Property CarrierCodeSymbol() As String
        Get
            Return _carrierCode
        End Get
    End Property
    Friend _packageLocation As String = ""
    Public ReadOnly Property PackageLocation() As String
        Get
            Return _packageLocation
        End Get
    End Property

    ''' <summary>
    ''' Request XML text, starting empty and returned unchanged by RequestXMLDoc.
    ''' </summary>
    Friend _requestXml As String = ""

    Public ReadOnly Property RequestXMLDoc As String
        Get
            Return _requestXml
        End Get
    End Property
    ''' <summary>
    ''' Response XML text, starting empty and returned unchanged by ResponseXMLDoc.
    ''' </summary>
    Friend _responseXml As String = ""
    Public ReadOnly Property ResponseXMLDoc As String
        Get
            Return _responseXml
        End Get
    End Property
#Region "Per Instance Members"
    ''' <summary>
    ''' Every property in this region only reads from _scheduleChange, so replacing that field
    ''' changes all of them at once.
    ''' </summary>
    Public ReadOnly Property Urbanization() As String
        Get
            Return _scheduleChange.Urbanization
        End Get
    End Property
    Public ReadOnly Property Company() As String
        Get
            Return _scheduleChange.Company
        End Get
    End Property
    Public ReadOnly Property Zip5() As String
        Get
            Return _scheduleChange.Zip5
        End Get
    End Property
    Public ReadOnly Property Zip4() As String
        Get
            Return _scheduleChange.Zip4
        End Get
    End Property
    Public ReadOnly Property State() As String
        Get
            Return _scheduleChange.State
        End Get
    End Property
    Public ReadOnly Property City() As String
        Get
            Return _scheduleChange.City
        End Get
    End Property
    Public ReadOnly Property SuiteOrApartment() As String
        Get
            Return _scheduleChange.SuiteOrApartment
        End Get
    End Property
    Public ReadOnly Property StreetAddress() As String
        Get
            Return _scheduleChange.StreetAddress
        End Get
    End Property
    ''' <summary>
    ''' Integer, so only whole units can be held; the default comes from the base instance.
    ''' </summary>
    Public ReadOnly Property EstimatedWeight() As Integer
        Get
            Return _scheduleChange.EstimatedWeight
        End Get
    End Property
    Public ReadOnly Property LastName() As String
        Get
            Return _scheduleChange.LastName
        End Get
    End Property
    Public ReadOnly Property FirstName() As String
        Get
            Return _scheduleChange.FirstName
        End Get
    End Property
    ''' <summary>
    ''' Each mail class has its own count, and no total is computed here.
    ''' </summary>
    Public ReadOnly Property PackageCountExpressMail() As Integer
        Get
            Return _scheduleChange.PackageCountExpressMail
        End Get
    End Property
    Public ReadOnly Property PackageCountInternationalMail() As Integer
        Get
            Return _scheduleChange.PackageCountInternationalMail
        End Get
    End Property
    Public ReadOnly Property PackageCountOtherPackages() As Integer
        Get
            Return _scheduleChange.PackageCountOtherPackages
        End Get
    End Property
    Public ReadOnly Property PackageCountPriorityMail() As Integer
        Get
            Return _scheduleChange.PackageCountPriorityMail
        End Get
    End Property
    Public ReadOnly Property PhoneExtension() As String
        Get
            Return _scheduleChange.PhoneExtension
        End Get
    End Property
    Public ReadOnly Property PhoneNumber() As String
        Get
            Return _scheduleChange.PhoneNumber
        End Get
    End Property
    Public ReadOnly Property SpecialInstructions() As String
        Get
            Return _scheduleChange.SpecialInstructions
        End Get
    End Property
#End Region

End Class

''' <summary>
''' Result of an inquiry transaction. CarrierPickupInquiryRecord.ToInquiryResponse creates one and
''' fills the confirmation number and eight address fields, leaving every other field at its
''' default.
''' </summary>
Public Class CarrierPickupInquiryResponse
    Friend _pickupDayOfWeek As String = ""
    Public ReadOnly Property PickupDayOfWeek() As String
        Get
            Return _pickupDayOfWeek
        End Get
    End Property
    ''' <summary>
    ''' Has to exist at construction, because ToInquiryResponse writes the address fields straight
    ''' into it without creating it.
    ''' </summary>
    Friend _scheduleChange As New _ScheduleChangeBase
    ''' <summary>
    ''' ToInquiryResponse leaves this False, so the response reads as failed until other code sets
    ''' it.
    ''' </summary>
    Friend _transactionSuccessful As Boolean = False
    Public ReadOnly Property TransactionSuccessful() As Boolean
        Get
            Return _transactionSuccessful
        End Get
    End Property
    Friend _transactionErrorMessage As String = ""
    Public ReadOnly Property TransactionErrorMessage() As String
        Get
            Return _transactionErrorMessage
        End Get
    End Property
    Friend _pickupDate As String = ""
    Public ReadOnly Property PickupDate() As String
        Get
            Return _pickupDate
        End Get
    End Property
    ''' <summary>
    ''' ToInquiryResponse copies the record's confirmation number here; that number was already
    ''' trimmed and uppercased by the record's setter.
    ''' </summary>
    Friend _confirmationNumber As String = ""
    Public ReadOnly Property ConfirmationNumber() As String
        Get
            Return _confirmationNumber
        End Get
    End Property
    Friend _packageLocation As String = ""
    Public ReadOnly Property PackageLocation() As String
        Get
            Return _packageLocation
        End Get
    End Property

    Friend _requestXml As String = ""

    Public ReadOnly Property RequestXMLDoc As String
        Get
            Return _requestXml
        End Get
    End Property
    Friend _responseXml As String = ""
    Public ReadOnly Property ResponseXMLDoc As String
        Get
            Return _responseXml
        End Get
    End Property
#Region "Per Instance Members"
    ''' <summary>
    ''' These read-throughs return what ToInquiryResponse copied from the record's address fields.
    ''' </summary>
    Public ReadOnly Property Urbanization() As String
        Get
            Return _scheduleChange.Urbanization
        End Get
    End Property
    Public ReadOnly Property Company() As String
        Get
            Return _scheduleChange.Company
        End Get
    End Property
    Public ReadOnly Property Zip5() As String
        Get
            Return _scheduleChange.Zip5
        End Get
    End Property
    Public ReadOnly Property Zip4() As String
        Get
            Return _scheduleChange.Zip4
        End Get
    End Property
    Public ReadOnly Property State() As String
        Get
            Return _scheduleChange.State
        End Get
    End Property
    Public ReadOnly Property City() As String
        Get
            Return _scheduleChange.City
        End Get
    End Property
    Public ReadOnly Property SuiteOrApartment() As String
        Get
            Return _scheduleChange.SuiteOrApartment
        End Get
    End Property
    Public ReadOnly Property StreetAddress() As String
        Get
            Return _scheduleChange.StreetAddress
        End Get
    End Property
    ''' <summary>
    ''' ToInquiryResponse does not fill this or the contact and package values below, so they keep
    ''' the base instance's defaults unless other code sets them.
    ''' </summary>
    Public ReadOnly Property EstimatedWeight() As Integer
        Get
            Return _scheduleChange.EstimatedWeight
        End Get
    End Property
    Public ReadOnly Property LastName() As String
        Get
            Return _scheduleChange.LastName
        End Get
    End Property
    Public ReadOnly Property FirstName() As String
        Get
            Return _scheduleChange.FirstName
        End Get
    End Property
    Public ReadOnly Property PackageCountExpressMail() As Integer
        Get
            Return _scheduleChange.PackageCountExpressMail
        End Get
    End Property
    Public ReadOnly Property PackageCountInternationalMail() As Integer
        Get
            Return _scheduleChange.PackageCountInternationalMail
        End Get
    End Property
    Public ReadOnly Property PackageCountOtherPackages() As Integer
        Get
            Return _scheduleChange.PackageCountOtherPackages
        End Get
    End Property
    Public ReadOnly Property PackageCountPriorityMail() As Integer
        Get
            Return _scheduleChange.PackageCountPriorityMail
        End Get
    End Property
    Public ReadOnly Property PhoneExtension() As String
        Get
            Return _scheduleChange.PhoneExtension
        End Get
    End Property
    Public ReadOnly Property PhoneNumber() As String
        Get
            Return _scheduleChange.PhoneNumber
        End Get
    End Property
    Public ReadOnly Property SpecialInstructions() As String
        Get
            Return _scheduleChange.SpecialInstructions
        End Get
    End Property
#End Region

End Class

''' <summary>
''' Result of a change transaction; it has the same members as the other responses plus Status.
''' </summary>
Public Class CarrierPickupChangeResponse
    Friend _pickupDayOfWeek As String = ""
    Public ReadOnly Property PickupDayOfWeek() As String
        Get
            Return _pickupDayOfWeek
        End Get
    End Property
    ''' <summary>
    ''' Created per response, as in the other two classes; the properties in the region below read
    ''' from it.
    ''' </summary>
    Friend _scheduleChange As New _ScheduleChangeBase
    Friend _transactionSuccessful As Boolean = False
    Public ReadOnly Property TransactionSuccessful() As Boolean
        Get
            Return _transactionSuccessful
        End Get
    End Property
    Friend _transactionErrorMessage As String = ""
    Public ReadOnly Property TransactionErrorMessage() As String
        Get
            Return _transactionErrorMessage
        End Get
    End Property
    Friend _pickupDate As String = ""
    Public ReadOnly Property PickupDate() As String
        Get
            Return _pickupDate
        End Get
    End Property
    Friend _confirmationNumber As String = ""
    Public ReadOnly Property ConfirmationNumber() As String
        Get
            Return _confirmationNumber
        End Get
    End Property
    Friend _packageLocation As String = ""
    Public ReadOnly Property PackageLocation() As String
        Get
            Return _packageLocation
        End Get
    End Property
    ''' <summary>
    ''' Starts empty and is returned unchanged by Status; no values are checked or mapped here,
    ''' unlike the carrier code.
    ''' </summary>
    Friend _status As String = ""
    Public ReadOnly Property Status() As String
        Get
            Return _status
        End Get
    End Property
    Friend _requestXml As String = ""
    Public ReadOnly Property RequestXMLDoc As String
        Get
            Return _requestXml
        End Get
    End Property
    ''' <summary>
    ''' Starts empty and is returned unchanged by ResponseXMLDoc.
    ''' </summary>
    Friend _responseXml As String = ""
    Public ReadOnly Property ResponseXMLDoc As String
        Get
            Return _responseXml
        End Get
    End Property
#Region "Per Instance Members"
    ''' <summary>
    ''' Read-through to _scheduleChange, like the rest of this region.
    ''' </summary>
    Public ReadOnly Property Urbanization() As String
        Get
            Return _scheduleChange.Urbanization
        End Get
    End Property
    Public ReadOnly Property Company() As String
        Get
            Return _scheduleChange.Company
        End Get
    End Property
    Public ReadOnly Property Zip5() As String
        Get
            Return _scheduleChange.Zip5
        End Get
    End Property
    Public ReadOnly Property Zip4() As String
        Get
            Return _scheduleChange.Zip4
        End Get
    End Property
    Public ReadOnly Property State() As String
        Get
            Return _scheduleChange.State
        End Get
    End Property
    Public ReadOnly Property City() As String
        Get
            Return _scheduleChange.City
        End Get
    End Property
    Public ReadOnly Property SuiteOrApartment() As String
        Get
            Return _scheduleChange.SuiteOrApartment
        End Get
    End Property
    Public ReadOnly Property StreetAddress() As String
        Get
            Return _scheduleChange.StreetAddress
        End Get
    End Property
    Public ReadOnly Property EstimatedWeight() As Integer
        Get
            Return _scheduleChange.EstimatedWeight
        End Get
    End Property
    Public ReadOnly Property LastName() As String
        Get
            Return _scheduleChange.LastName
        End Get
    End Property
    Public ReadOnly Property FirstName() As String
        Get
            Return _scheduleChange.FirstName
        End Get
    End Property
    Public ReadOnly Property PackageCountExpressMail() As Integer
        Get
            Return _scheduleChange.PackageCountExpressMail
        End Get
    End Property
    Public ReadOnly Property PackageCountInternationalMail() As Integer
        Get
            Return _scheduleChange.PackageCountInternationalMail
        End Get
    End Property
    Public ReadOnly Property PackageCountOtherPackages() As Integer
        Get
            Return _scheduleChange.PackageCountOtherPackages
        End Get
    End Property
    Public ReadOnly Property PackageCountPriorityMail() As Integer
        Get
            Return _scheduleChange.PackageCountPriorityMail
        End Get
    End Property
    Public ReadOnly Property PhoneExtension() As String
        Get
            Return _scheduleChange.PhoneExtension
        End Get
    End Property
    Public ReadOnly Property PhoneNumber() As String
        Get
            Return _scheduleChange.PhoneNumber
        End Get
    End Property
    Public ReadOnly Property SpecialInstructions() As String
        Get
            Return _scheduleChange.SpecialInstructions
        End Get
    End Property
#End Region
End Class


#End Region
