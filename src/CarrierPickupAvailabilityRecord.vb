Option Explicit On
Option Strict On

''' <summary>
''' Carrier Pickup Availability Record class.
''' </summary>
Public Class CarrierPickupAvailabilityRecord

#Region "Fields"

   ''' <summary>
   ''' This record carries only the pickup address. It has no contact, package or confirmation
   ''' fields and no Duplicate or Normalize of its own.
   ''' </summary>
   Private _baseAddress As New AddressRecord

#End Region

#Region "Properties"
   ''' <summary>
   ''' This property is not part of the public interface of this class.
   ''' </summary>
   Friend ReadOnly Property BaseAddressRecord() As AddressRecord
      Get
         ' Returns the live address record, not a copy. Changes made through it change this
         ' request.
         Return _baseAddress
      End Get
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's Urbanization.
   ''' </summary>
   Public Property Urbanization() As String
      Get
         Return _baseAddress.Urbanization
      End Get
      Set(ByVal Value As String)
         ' Tidying happens in AddressRecord: Nothing is ignored, and other values are trimmed and
         ' upper-cased.
         _baseAddress.Urbanization = Value
      End Set
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's Company.
   ''' </summary>
   Public Property Company() As String
      Get
         Return _baseAddress.Company
      End Get
      Set(ByVal Value As String)
         _baseAddress.Company = Value
      End Set
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's Zip5.
   ''' </summary>
   Public Property Zip5() As String
      Get
         Return _baseAddress.Zip5
      End Get
      Set(ByVal Value As String)
         ' A nine-digit value assigned here also sets Zip4 (see AddressRecord.ParseCombinedZip).
         _baseAddress.Zip5 = Value
      End Set
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's Zip4.
   ''' </summary>
   Public Property Zip4() As String
      Get
         Return _baseAddress.Zip4
      End Get
      Set(ByVal Value As String)
         _baseAddress.Zip4 = Value
      End Set
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's State.
   ''' </summary>
   Public Property State() As String
      Get
         Return _baseAddress.State
      End Get
      Set(ByVal Value As String)
         _baseAddress.State = Value
      End Set
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's City.
   ''' </summary>
   Public Property City() As String
      Get
         Return _baseAddress.City
      End Get
      Set(ByVal Value As String)
         _baseAddress.City = Value
      End Set
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's suite or apartment.
   ''' </summary>
   Public Property SuiteOrApartment() As String
      Get
         Return _baseAddress.SuiteOrApartment
      End Get
      Set(ByVal Value As String)
         _baseAddress.SuiteOrApartment = Value
      End Set
   End Property

   ''' <summary>
   ''' Represents the Pick up Location's Street Address.
   ''' </summary>
   Public Property StreetAddress() As String
      Get
         Return _baseAddress.StreetAddress
      End Get
      Set(ByVal Value As String)
         _baseAddress.StreetAddress = Value
      End Set
   End Property

#End Region

End Class
