Option Explicit On
Option Strict On

''' <summary>
''' Carrier Pickup Availability Response class.
''' </summary>
Public Class CarrierPickupAvailabilityResponse

#Region "Fields"

   ''' <summary>
   ''' All text fields start as "" and the success flag starts as False. An unfilled response
   ''' therefore reads as failed, with no date, code or error text.
   ''' </summary>
   Friend DayOfWeek As String = ""
   Friend CarrierCode As String = ""
   ''' <summary>
   ''' Brackets are needed because Date is a Visual Basic keyword.
   ''' </summary>
   Friend [Date] As String = ""
   Friend _addressRecord As New AddressRecord
   Friend ErrorMessage As String = ""
   Friend _successful As Boolean = False
   Friend RequestXml As String = ""
   ''' <summary>
   ''' Holds the response XML text that ResponseXMLDoc returns.
   ''' </summary>
   Friend ResponseXml As String = ""

#End Region

#Region "Properties"

    ''' <summary>
    ''' Represents the response that the Carrier Pickup Availability Web service sends back.
    ''' </summary>
    Public ReadOnly Property ResponseXMLDoc() As String
        Get
            Return ResponseXml
        End Get
    End Property

    ''' <summary>
    ''' Represents the request that the Carrier Pickup Availability Web service uses when building its response.
    ''' </summary>
    Public ReadOnly Property RequestXMLDoc() As String
        Get
            Return RequestXml
        End Get
    End Property

   ''' <summary>
   ''' Represents the code for pickup. 
   ''' </summary> 
   Public ReadOnly Property CarrierCodeFriendlyName() As String
      Get
         ' Only "C", "H" and "R" have a friendly name. Any other code, including an empty one,
         ' yields "".
         Dim friendlyName As String = ""
         Select Case CarrierCode
            Case "C"
               friendlyName = "CITY"
            Case "H"
               friendlyName = "HIGHWAY"
            Case "R"
               friendlyName = "RURAL"
         End Select
         Return friendlyName
      End Get
    End Property

   ''' <summary>
   ''' Represents the code for pickup. 
   ''' </summary>
   Public ReadOnly Property CarrierCodeSymbol() As String
      Get
         ' Returns the code exactly as stored. For example, "H" is returned here, while
         ' CarrierCodeFriendlyName gives "HIGHWAY".
         Return CarrierCode
      End Get
    End Property


   ''' <summary>
   ''' Represents the Pick up Date.
   ''' </summary>
    Public ReadOnly Property PickupDate() As String
      Get
         ' The date and day of week are kept as the strings received. They are not parsed or
         ' checked against each other.
         Return [Date]
      End Get
    End Property

   ''' <summary>
   ''' Returns true when the transaction executed successfully and returned the expected values. The value is false if there was a problem.
   ''' </summary>
   Public ReadOnly Property TransactionSuccessful() As Boolean
      Get
         Return _successful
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
   ''' Represents the Pick up Day of Week.
   ''' </summary>
    Public ReadOnly Property PickupDayOfWeek() As String
      Get
         Return DayOfWeek
      End Get
    End Property

   ''' <summary>
   ''' Represents the Pick up Location's Urbanization.
   ''' </summary>
   Public ReadOnly Property Urbanization() As String
      Get
         Return _addressRecord.Urbanization
      End Get
    End Property

   ''' <summary>
   ''' Represents the Pick up Location's Company.
   ''' </summary>
   Public ReadOnly Property Company() As String
      Get
         Return _addressRecord.Company
      End Get
    End Property

   ''' <summary>
   ''' Represents the Pick up Location's Zip5.
   ''' </summary>
   Public ReadOnly Property Zip5() As String
      Get
         Return _addressRecord.Zip5
      End Get
    End Property

   ''' <summary>
   ''' Represents the Pick up Location's Zip4.
   ''' </summary>
   Public ReadOnly Property Zip4() As String
      Get
         Return _addressRecord.Zip4
      End Get
    End Property

   ''' <summary>
   ''' Represents the Pick up Location's State.
   ''' </summary>
   Public ReadOnly Property State() As String
      Get
         Return _addressRecord.State
      End Get
    End Property

   ''' <summary>
   ''' Represents the Pick up Location's City.
   ''' </summary>
   Public ReadOnly Property City() As String
      Get
         Return _addressRecord.City
      End Get
    End Property

   ''' <summary>
   ''' Represents the Pick up Location's suite or apartment.
   ''' </summary>
   Public ReadOnly Property SuiteOrApartment() As String
      Get
         Return _addressRecord.SuiteOrApartment
      End Get
    End Property

   ''' <summary>
   ''' Represents the Pick up Location's Street Address.
   ''' </summary>
   Public ReadOnly Property StreetAddress() As String
      Get
         Return _addressRecord.StreetAddress
      End Get
    End Property

#End Region

End Class
