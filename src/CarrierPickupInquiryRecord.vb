''' <summary>
''' Input for an inquiry: an address held in an AddressRecord plus the confirmation number. The
''' public address properties write straight into that record, so any trimming or checking happens
''' there.
''' </summary>
Public Class CarrierPickupInquiryRecord

    Private m_Base As New AddressRecord
    Private m_Confirmation As String = ""
    ' Represents the USPS generated Pickup Confirmation Number corresponds of the carrier pickup you would like to inquire about. (required)
    Friend Function Clone() As CarrierPickupInquiryRecord
        Dim NewRecord As New CarrierPickupInquiryRecord
        NewRecord.m_Base = m_Base.Duplicate()
        NewRecord.m_Confirmation = m_Confirmation
        Return NewRecord
    End Function
    ''' <summary>
    ''' Only the confirmation number and the address fields are copied. Names, phone, counts, weight
    ''' and instructions keep the new response's defaults.
    ''' </summary>
    Friend Function ToInquiryResponse() As CarrierPickupInquiryResponse
        Dim Response As New CarrierPickupInquiryResponse
        Response._confirmationNumber = m_Confirmation

        Response._scheduleChange.City = m_Base.City
        Response._scheduleChange.Company = m_Base.Company
        Response._scheduleChange.State = m_Base.State
        Response._scheduleChange.StreetAddress = m_Base.StreetAddress
        Response._scheduleChange.SuiteOrApartment = m_Base.SuiteOrApartment
        Response._scheduleChange.Urbanization = m_Base.Urbanization
        Response._scheduleChange.Zip4 = m_Base.Zip4
        Response._scheduleChange.Zip5 = m_Base.Zip5
        Return Response
    End Function
    ''' <summary>
    ''' Normalizes the address, then strips markup from the confirmation number. SanitizeInput takes
    ''' the field ByRef, so m_Confirmation itself is rewritten: "&amp;" becomes a space, and "&lt;"
    ''' and "&gt;" are removed.
    ''' </summary>
    Friend Sub Normalize()
        m_Base.Normalize()
        SanitizeInput(m_Confirmation)
    End Sub
    ''' <summary>
    ''' REQUIRED: Represents the USPS generated confirmation number of the carrier pickup that you want to inquire about
    ''' </summary>
    Public Property ConfirmationNumber() As String
        Get
            Return m_Confirmation
        End Get
        Set(ByVal value As String)
            ' Null is ignored; any other value is trimmed and upper-cased, e.g. " ab12 " becomes
            ' "AB12".
            If Not IsNothing(value) Then m_Confirmation = value.Trim.ToUpper
        End Set
    End Property

    ''' <summary>
    ''' Hands out the live record, not a copy, so changes made through it alter this inquiry.
    ''' </summary>
    Friend ReadOnly Property BaseAddressRecord() As AddressRecord
        Get
            Return m_Base
        End Get
    End Property
#Region "Per Instance Members"

    ''' <summary>
    ''' OPTIONAL: Used only in Puerto Rico addresses
    ''' </summary>
    Public Property Urbanization() As String
        Get
            Return m_Base.Urbanization
        End Get
        Set(ByVal value As String)
            ' Stored as given; any trimming or checking is left to AddressRecord.
            m_Base.Urbanization = value
        End Set
    End Property

    ''' <summary>
    ''' REQUIRED: Address line 1 consists of company name 
    ''' valid entries: 
    '''     numbers 0-9                       
    '''     letters A-Z (uppercase or lowercase)        
    '''     and selected special characters ( ) @ - . , # “
    ''' </summary>
    Public Property Company() As String
        Get
            Return m_Base.Company
        End Get
        Set(ByVal value As String)
            m_Base.Company = value
        End Set
    End Property
 

    ''' <summary>
    ''' REQUIRED (or combination of Zip5 and Zip4): Represents pickup address Zip5. 5 numeric characters
    ''' </summary>
    Public Property Zip5() As String
        Get
            Return m_Base.Zip5
        End Get
        Set(ByVal value As String)
            m_Base.Zip5 = value
        End Set
    End Property

    ''' <summary>
    ''' REQUIRED (or combination of Zip5 and Zip4): Represents pickup address Zip4. 4 numeric characters
    ''' </summary>
    Public Property Zip4() As String
        Get
            Return m_Base.Zip4
        End Get
        Set(ByVal value As String)
            m_Base.Zip4 = value
        End Set
    End Property

    ''' <summary>
    ''' Required: Represents pickup address state
    ''' </summary>
    ''' <remarks>
    ''' *** Spell out state names except for Washington D.C., which must be abbreviated DC.  ***
    ''' </remarks>
    Public Property State() As String
        Get
            Return m_Base.State
        End Get
        Set(ByVal value As String)
            m_Base.State = value
        End Set
    End Property

    ''' <summary>
    ''' REQUIRED: Pickup address city
    ''' </summary>
    ''' <remarks>
    ''' valid entries for city: 
    '''     letters A-Z (uppercase or lowercase) 
    '''     digits 0-9                
    '''     and the special characters , ( ) @ &amp; # &amp; - /.  Do not enter any other characters.
    ''' </remarks>
    Public Property City() As String
        Get
            Return m_Base.City
        End Get
        Set(ByVal value As String)
            m_Base.City = value
        End Set
    End Property

    ''' <summary>
    ''' OPTIONAL: Pickup address SUITE or APARTMENT
    ''' valid entries for Suite or Apartment line 2: 
    '''     letters A-Z (uppercase or lowercase)        
    '''     digits 0-9                
    '''     and the special characters , ( ) @ &amp; # &apos; - /.  Do not enter any other characters.	
    ''' </summary>
    Public Property SuiteOrApartment() As String
        Get
            Return m_Base.SuiteOrApartment
        End Get
        Set(ByVal value As String)
            m_Base.SuiteOrApartment = value
        End Set
    End Property

    ''' <summary>
    ''' REQUIRED: Pickup address street address
    ''' valid entries for Address line 3 consist of: 
    '''     letters A-Z (uppercase or lowercase)        
    '''     digits 0-9                
    '''     and the special characters ( ) @ &amp; # &apos; - / “          
    '''     Do not enter any other characters.	
    ''' </summary>
    Public Property StreetAddress() As String
        Get
            Return m_Base.StreetAddress
        End Get
        Set(ByVal value As String)
            m_Base.StreetAddress = value
        End Set
    End Property

#End Region

End Class
