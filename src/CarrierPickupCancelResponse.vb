Option Explicit On
Option Strict On

''' <summary>
''' Carrier Pickup Cancel Response class.
''' </summary>
Public Class CarrierPickupCancelResponse

#Region "Fields"

   ''' <summary>
   ''' Starts as an empty address record, so the address properties below return "" rather than
   ''' Nothing when the service sent no address. This holds until other code in the assembly
   ''' replaces the record.
   ''' </summary>
   Friend AddressRecord As New AddressRecord
   ''' <summary>
   ''' Until filled in, a response reads as a failed transaction with no error text and no
   ''' confirmation.
   ''' </summary>
   Friend ErrorMessage As String = ""
   Friend Successful As Boolean = False
   Friend Confirmation As String = ""
   Friend StatusCode As String = ""
   ''' <summary>
   ''' The request and response XML are kept only as plain text. Nothing here parses them.
   ''' </summary>
   Friend RequestXml As String = ""
   Friend ResponseXml As String = ""

#End Region

#Region "Properties"

   ''' <summary>
   ''' Represents the response that the Cancel Pickup Web service sends back.
   ''' </summary>
   Public ReadOnly Property ResponseXMLDoc() As String
      Get
         Return ResponseXml
      End Get
   End Property

   ''' <summary>
   ''' Represents the request that the Cancel Pickup Web service uses when building its response.
   ''' </summary>
   Public ReadOnly Property RequestXMLDoc() As String
      Get
         Return RequestXml
      End Get
   End Property

   ''' <summary>
   ''' Represents the Carrier Pickup Confirmation Number.
   ''' </summary>
   Public ReadOnly Property ConfirmationNumber() As String
      Get
         Return Confirmation
      End Get
   End Property

   ''' <summary>
   ''' Represents the status of the Carrier Pickup.
   ''' </summary>
   Public ReadOnly Property Status() As String
      Get
         Return StatusCode
      End Get
   End Property

   ''' <summary>
   ''' Returns true when the transaction executed successfully and returned the expected values. The value is false if there was a problem.
   ''' </summary>
   Public ReadOnly Property TransactionSuccessful() As Boolean
      Get
         Return Successful
      End Get
   End Property

   ''' <summary>
   ''' Returns information about any errors that occurred when the web service was executing; especially informative when the TransactionSuccessful property returns false.
   ''' </summary>
   Public ReadOnly Property TransactionErrorMessage() As String
      Get
         Return ErrorMessage
      End Get
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's Urbanization.
   ''' </summary>
   Public ReadOnly Property Urbanization() As String
      Get
         ' The address properties read straight from the record, which stores the trimmed,
         ' upper-cased values set by its own setters.
         Return AddressRecord.Urbanization
      End Get
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's Company.
   ''' </summary>
   Public ReadOnly Property Company() As String
      Get
         Return AddressRecord.Company
      End Get
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's Zip5.
   ''' </summary>
   Public ReadOnly Property Zip5() As String
      Get
         Return AddressRecord.Zip5
      End Get
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's Zip4.
   ''' </summary>
   Public ReadOnly Property Zip4() As String
      Get
         Return AddressRecord.Zip4
      End Get
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's State.
   ''' </summary>
   Public ReadOnly Property State() As String
      Get
         Return AddressRecord.State
      End Get
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's City.
   ''' </summary>
   Public ReadOnly Property City() As String
      Get
         Return AddressRecord.City
      End Get
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's suite or apartment.
   ''' </summary>
   Public ReadOnly Property SuiteOrApartment() As String
      Get
         Return AddressRecord.SuiteOrApartment
      End Get
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's Street Address.
   ''' </summary>
   Public ReadOnly Property StreetAddress() As String
      Get
         Return AddressRecord.StreetAddress
      End Get
    End Property

#End Region

End Class
