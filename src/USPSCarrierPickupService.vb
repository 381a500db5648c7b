''' <summary>
''' Holds the USPS user ID sent with every request from one service instance. Each
''' USPSCarrierPickupService owns its own copy, so two instances can use different IDs.
''' </summary>
Friend Class UspsLicense
  ''' <summary>
  ''' Starts empty, so Validate fails until a non-blank ID is assigned through USPSUserID.
  ''' </summary>
  Private m_UspsUserId As String = ""

  ''' <summary>
  ''' Returns True and leaves sErrDescr untouched when the ID is usable. Only the False path
  ''' writes an error description, so callers should read sErrDescr only after a False result.
  ''' </summary>
  Friend Function Validate(ByRef sErrDescr As String) As Boolean
    '---- Ensures the license is correct and 
    '     generates an error description if it is not.
    ServiceUtilities.SanitizeInput(m_UspsUserId)

    ' The emptiness test runs after SanitizeInput, so it checks the sanitized value rather than
    ' the value as assigned.
    If m_UspsUserId = "" Then
      sErrDescr = "INVALID USPS USER ID IN LICENSE OBJECT"
    Else
      Return True
    End If

    Return False
  End Function

  Public Property USPSUserID() As String
    Get
      Return m_UspsUserId
    End Get
    Set(ByVal Value As String)
      ' Assigning Nothing is ignored and the previous ID is kept. It does not clear the ID.
      If Not IsNothing(Value) Then
        ' Trimming means an all-blank ID such as "   " is stored as empty and later fails
        ' Validate.
        m_UspsUserId = Value.Trim
      End If
    End Set
  End Property
End Class

''' <summary>The <c>USPSCarrierPickupService</c> class implements all of the 
''' actions provided by the United States Postal Service Carrier Pickup Web Service
''' <example>The following routine demonstrates 
''' how to set all configuration settings needed to 
''' make a call to the USPS Carrier Pickup service.
''' <code>
'''   Private Sub ConfigureCarrierPickup()
'''
'''       Try
'''          m_PickupSvc = New USPSCarrierPickupTool.USPSCarrierPickupService
'''
'''          '---- Set global settings for the web requests.
'''          m_PickupSvc.ConnectionTimeout = 5    'Sets the web timeout
'''          m_PickupSvc.ProxyEnabled = False    'Turn on by setting to true
'''          m_PickupSvc.ProxyAddress = ""
'''          m_PickupSvc.ProxyDomain = ""
'''          m_PickupSvc.ProxyID = ""
'''          m_PickupSvc.ProxyPort = 0
'''          m_PickupSvc.ProxyPassword = ""
'''
'''          '---- The USPS User ID must be set up with the USPS
'''          '     prior to making any requests.
'''          m_PickupSvc.USPSUserID = "YOUR_USPS_ID"
'''
'''       Catch ex As Exception
'''
'''           MessageBox.Show("ConfigureCarrierPickup: " &amp; ex.Message)
'''       End Try
'''    End Sub
'''    </code> </example>
''' 
''' </summary>
Public Class USPSCarrierPickupService

#Region "Declares For: USPSCarrierPickupService"
  ''' <summary>
  ''' Every request method, live or sample, passes this same license object to the client.
  ''' </summary>
  Private USPSUserIDLic As New UspsLicense
  Private m_LicMgr As LicenseValidator
  Private m_LibVersion As String

  Private Const csSETTINGS_PATH As String = "SOFTWARE\USPSCarrierPickupTool\Settings"
  Private Const csDEFAULT_COMPANY_NAME As String = "Q2FSaVBqWXZiZ2Y2amQ4ZA=="

  Private m_Client As CarrierPickupClient
#End Region

#Region "Constructors"
  Public Sub New()
    ' UnlockComponent, IsUnlocked and every request share this one validator, so unlock state
    ' belongs to this instance.
    m_LicMgr = New LicenseValidator(csDEFAULT_COMPANY_NAME, csSETTINGS_PATH)
    ' The version is read once here; Version returns this cached value.
    m_LibVersion = ServiceUtilities.GetAssemblyVersion()

    ' One client per service instance; all public request methods go through it.
    m_Client = New CarrierPickupClient
  End Sub

#End Region

#Region "Public Enums"
  ''' <summary>
  '''   Specifies where the packages are left on the customer's premises for the carrier pickup.
  ''' </summary>
  Public Enum PackageLocations
    ''' <summary>
    '''   The package is left at the front of the house.
    ''' </summary>
    FrontDoor = 0
    ''' <summary>
    '''   The package is left at the back of the house.
    ''' </summary>
    BackDoor = 1
    ''' <summary>
    '''   The package is left at the side of the house.
    ''' </summary>
    SideDoor = 2
    ''' <summary>
    '''   Instructs the driver to knock on the door or ring the bell before leaving the packages.
    ''' </summary>
    KnockOnDoor_RingBell = 3
    ''' <summary>
    '''   The package is left in the customer's mailroom.
    ''' </summary>
    MailRoom = 4
    ''' <summary>
    '''   The package is left at the office.
    ''' </summary>
    Office = 5
    ''' <summary>
    '''   The package is left at the reception area.
    ''' </summary>
    Reception = 6
    ''' <summary>
    '''   The package is left by or in the mailbox.
    ''' </summary>
    In_Or_At_Mailbox = 7
    ''' <summary>
    '''   The package is left at a location not listed here.  One would most
    '''   likely choose this option along with special instructions.
    ''' </summary>
    Other = 8
  End Enum

#End Region

#Region "OpenCarrierPickupAvailability"
  ''' <summary>
  '''   Validates the address information provided for inclusion in CarrierPickupSchedule() request.  A 
  '''   successful response from this method only validates the address in which the carrier pickup request 
  '''   is to be scheduled.  Once an address has been validated, the client application stores the address for 
  '''   future pickup scheduling.  As there can only be a single scheduled pickup at each validated address 
  '''   this method should only be called once per address after which the client application will have to 
  '''   remember those addresses that have been validated and only schedule carrier pickups for them.  
  '''   Schedule request attempts for those addresses that have not been validated will generate an error.
  ''' </summary>
  '''<remarks><para>
  ''' Documentation for the USPS Carrier Pickup Web Service may be 
  '''   found at <a 
  '''   href="http://pe.usps.gov/text/pub125/pub125.htm#10">http://pe.usps.gov/text/pub125/pub125.htm#10</a>.
  ''' </para></remarks>
  ''' <returns>Returns <c>CarrierPickupAvailabilityResponse</c> object populated with the response data.</returns>
  ''' <param name="AvailabilityRecord"> The CarrierPickupAvailability object containing information for 
  '''   determining service availability.</param>
  Public Function CarrierPickupAvailabilityRequest(ByVal AvailabilityRecord As CarrierPickupAvailabilityRecord) As CarrierPickupAvailabilityResponse
    ' The last argument is False for live requests and True in every sample method. This flag is
    ' the only difference between a live call and its sample counterpart.
    Return m_Client.RequestAvailability(USPSUserIDLic, AvailabilityRecord, m_LicMgr, False)
  End Function
#End Region

#Region "CarrierPickupAvailabilityTestRequest1"
  ''' <summary>
  '''   This method demonstrates to the developer an example of a successful
  '''   Availability Request with the USPS.
  ''' </summary>
  ''' <returns>Returns <c>CarrierPickupAvailabilityResponse </c>object populated with the response data.</returns>
  Public Function CarrierPickupAvailabilityTestRequest1() As CarrierPickupAvailabilityResponse
    ' Fills every address field, including company, suite and ZIP+4, to show the fullest form of
    ' the request.
    Dim availabilityRecord As New CarrierPickupAvailabilityRecord
    With availabilityRecord
      .Company = "ABC Corp."
      .SuiteOrApartment = "Suite 777"
      .StreetAddress = "1390 Market Street"
      .City = "Houston"
      .State = "TX"
      .Zip5 = "77058"
      .Zip4 = "1234"
    End With

    Return m_Client.RequestAvailability(USPSUserIDLic, availabilityRecord, _
                                     m_LicMgr, True)
  End Function
#End Region

#Region "CarrierPickupAvailabilityTestRequest2"
  ''' <summary>
  '''   This method demonstrates to the developer an example of a successful
  '''   Availability Request with the USPS.
  ''' </summary>
  ''' <returns>Returns <c>CarrierPickupAvailabilityResponse </c> object populated with the response data.</returns>
  Public Function CarrierPickupAvailabilityTestRequest2() As CarrierPickupAvailabilityResponse
    ' Sets only the street address and 5-digit ZIP, showing the shortest address the sample
    ' relies on. Fields left unset keep whatever defaults the record type gives them.
    Dim availabilityRecord As New CarrierPickupAvailabilityRecord
    With availabilityRecord
      .StreetAddress = "1390 Market Street"
      .Zip5 = "77058"
    End With

    Return m_Client.RequestAvailability(USPSUserIDLic, availabilityRecord, _
                                     m_LicMgr, True)
  End Function
#End Region

#Region "OpenCarrierPickupSchedule"
  ''' <summary>
  '''   Schedules a carrier pickup with the USPS.  The response data from this method contains the 
  '''   confirmation number.  A record of the pickup request is generated in the USPS database at this point. 
  '''   It is recommended that the confirmation number is recorded in the application local database for the 
  '''   purpose of cancelling, inquiring, changing or rescheduling the pickup, which can be done using the 
  '''   corresponding Web Service Web Carrier Pickup methods.
  ''' </summary>
  '''<remarks><para>
  '''   Documentation for the USPS Carrier Pickup Web Service may be 
  '''   found at <a 
  '''   href="http://pe.usps.gov/text/pub125/pub125.htm#10">http://pe.usps.gov/text/pub125/pub125.htm#10</a>.
  ''' </para>
  ''' </remarks>
  ''' <returns>Returns <c>CarrierPickupScheduleResponse</c> object populated with the response data.</returns>
  ''' <param name="ScheduleRecord"> The CarrierPickupScheduleRecord object containing the data needed to 
  '''   schedule a carrier pickup.</param>
  Public Function CarrierPickupScheduleRequest(ByVal ScheduleRecord As CarrierPickupScheduleRecord) As CarrierPickupScheduleResponse
    Return m_Client.RequestSchedule(USPSUserIDLic, ScheduleRecord, m_LicMgr, False)
  End Function
#End Region

#Region "CarrierPickupScheduleTestRequest1"
  ''' <summary>
  '''   This method demonstrates to the developer an example of a successful Schedule Request with the 
  '''   USPS
  ''' </summary>
  ''' <returns>Returns <c>CarrierPickupScheduleResponse </c> object populated with 
  ''' the response data.</returns>
  Public Function CarrierPickupScheduleTestRequest1() As CarrierPickupScheduleResponse
    ' Sets every package count and the extension, so all record fields are exercised in one
    ' request.
    Dim scheduleRecord As New CarrierPickupScheduleRecord
    With scheduleRecord
      .FirstName = "John"
      .LastName = "Doe"
      .Company = "ABC Corp."
      .SuiteOrApartment = "Suite 777"
      .StreetAddress = "1390 Market Street"
      .City = "Houston"
      .State = "TX"
      .Zip5 = "77058"
      .Zip4 = "1234"
      .PhoneNumber = "(555) 555-1234"
      .PhoneExtension = "201"
      .PackageCountExpressMail = 1
      .PackageCountPriorityMail = 1
      .PackageCountInternationalMail = 1
      .PackageCountOtherPackages = 1
      .EstimatedWeight = 14
      ' Other is paired with SpecialInstructions. The enum's own note says the two are meant to
      ' be used together.
      .PackageLocation = PackageLocations.Other
      .SpecialInstructions = "Packages are behind the screen door."
    End With

    Return m_Client.RequestSchedule(USPSUserIDLic, scheduleRecord, _
                                 m_LicMgr, True)
  End Function

#End Region

#Region "CarrierPickupScheduleTestRequest2"
  ''' <summary>
  '''   This method demonstrates to the developer an example of a successful Schedule Request with the 
  '''   USPS
  ''' </summary>
  ''' <returns>Returns <c>CarrierPickupScheduleResponse</c> object populated with the
  ''' response data.</returns>
  Public Function CarrierPickupScheduleTestRequest2() As CarrierPickupScheduleResponse
    ' Uses city and state without any ZIP, unlike the availability and cancel samples, which use
    ' ZIP without city and state.
    Dim scheduleRecord As New CarrierPickupScheduleRecord
    With scheduleRecord
      .FirstName = "John"
      .LastName = "Doe"
      .StreetAddress = "1390 Market Street"
      .City = "Houston"
      .State = "TX"
      .PhoneNumber = "(555) 555-1234"
      .PackageCountPriorityMail = 1
      .EstimatedWeight = 14
      .PackageLocation = PackageLocations.FrontDoor
    End With

    Return m_Client.RequestSchedule(USPSUserIDLic, scheduleRecord, _
                                 m_LicMgr, True)
  End Function

#End Region

#Region "OpenCarrierPickupCancel"
  ''' <summary>
  '''   Cancels a scheduled carrier pickup.  This method is used to cancel any carrier pickup scheduled. 
  '''   Due to other conditions, the carrier pickup may not be cancelled since the carrier may have already 
  '''   picked up the mail. 
  ''' </summary>
  '''<remarks><para>
  '''   Documentation for the USPS Carrier Pickup Web Service may be 
  '''   found at <a href="http://pe.usps.gov/text/pub125/pub125.htm#10">
  '''   http://pe.usps.gov/text/pub125/pub125.htm#10</a>.
  ''' </para></remarks>
  ''' <returns>Returns <c>CarrierPickupCancelResponse</c> object populated with the response data.</returns>
  ''' <param name="CancelRecord"> The CarrierPickupCancel object containing the confirmation number of the record to be 
  '''   cancelled.</param>
  Public Function CarrierPickupCancelRequest(ByVal CancelRecord As CarrierPickupCancelRecord) As CarrierPickupCancelResponse
    Return m_Client.RequestCancel(USPSUserIDLic, CancelRecord, m_LicMgr, False)
  End Function
#End Region

#Region "CarrierPickupCancelTestRequest1"
  ''' <summary>
  '''   This method demonstrates to the developer an example of a successful Cancel Request with the USPS
  ''' </summary>
  ''' <returns>Returns <c>CarrierPickupCancelResponse</c> object populated with 
  ''' the response data.</returns>
  Public Function CarrierPickupCancelTestRequest1() As CarrierPickupCancelResponse
    Dim cancelRecord As New CarrierPickupCancelRecord

    With cancelRecord
      .Company = "ABC Corp."
      .SuiteOrApartment = "Suite 777"
      .StreetAddress = "1390 Market Street"
      .City = "Houston"
      .State = "TX"
      .Zip5 = "77058"
      .Zip4 = "1234"
      ' The cancel, change and inquiry samples all use this same confirmation number. Change it
      ' in all of them together if it changes.
      .ConfirmationNumber = "WTC123456789"
    End With

    Return m_Client.RequestCancel(USPSUserIDLic, cancelRecord, _
                               m_LicMgr, True)
  End Function
#End Region

#Region "CarrierPickupCancelTestRequest2"
  ''' <summary>
  '''   This method demonstrates to the developer an example of a successful Cancel Request with the USPS
  ''' </summary>
  ''' <returns>Returns <c>CarrierPickupCancelResponse</c> object populated with 
  ''' the response data.</returns>
  Public Function CarrierPickupCancelTestRequest2() As CarrierPickupCancelResponse

    Dim cancelRecord As New CarrierPickupCancelRecord
    With cancelRecord
      .StreetAddress = "1390 Market Street"
      .Zip5 = "77058"
      .ConfirmationNumber = "WTC123456789"
    End With

    Return m_Client.RequestCancel(USPSUserIDLic, cancelRecord, _
                               m_LicMgr, True)
  End Function

#End Region

#Region "OpenCarrierPickupChange"
  ''' <summary>
  '''   Changes a scheduled carrier pickup.  This method is used to change any aspect of a carrier pickup 
  '''   scheduled on the USPS database.
  ''' </summary>
  '''<remarks><para>
  '''   Documentation for the USPS Carrier Pickup Web Service may be 
  '''   found at <a href="http://pe.usps.gov/text/pub125/pub125.htm#10">
  '''   http://pe.usps.gov/text/pub125/pub125.htm#10</a>.
  ''' </para></remarks>
  ''' <returns>Returns <c>CarrierPickupChangeResponse</c> object populated with the response data.</returns>
  ''' <param name="ChangeRecord"> The CarrierPickupChangeRecord object containing the modified data needed to 
  '''   change a carrier pickup.</param>
  Public Function CarrierPickupChangeRequest(ByVal ChangeRecord As CarrierPickupChangeRecord) As CarrierPickupChangeResponse
    Return m_Client.RequestChange(USPSUserIDLic, ChangeRecord, m_LicMgr, False)
  End Function
#End Region

#Region "CarrierPickupChangeTestRequest1"
  ''' <summary>
  '''   This method demonstrates to the developer an example of a successful Change Request with the USPS
  ''' </summary>
  ''' <returns>Returns <c>CarrierPickupChangeResponse</c> object populated with 
  ''' the response data.</returns>
  Public Function CarrierPickupChangeTestRequest1() As CarrierPickupChangeResponse
    Dim changeRecord As New CarrierPickupChangeRecord
    With changeRecord
      .FirstName = "John"
      .LastName = "Doe"
      .Company = "ABC Corp."
      .SuiteOrApartment = "Suite 777"
      .StreetAddress = "1390 Market Street"
      .City = "Houston"
      .State = "TX"
      .Zip5 = "77058"
      .Zip4 = "1234"
      .PhoneNumber = "(555) 555-1234"
      .PhoneExtension = "201"
      .PackageCountExpressMail = 1
      .PackageCountPriorityMail = 1
      .PackageCountInternationalMail = 1
      .PackageCountOtherPackages = 1
      .EstimatedWeight = 14
      .PackageLocation = PackageLocations.Other
      .SpecialInstructions = "Packages are behind the screen door."
      ' A change request carries the full schedule data plus the confirmation number of the
      ' pickup being changed.
      .ConfirmationNumber = "WTC123456789"
    End With

    Return m_Client.RequestChange(USPSUserIDLic, changeRecord, _
                               m_LicMgr, True)
  End Function
#End Region

#Region "CarrierPickupChangeTestRequest2"
  ''' <summary>
  '''   This method demonstrates to the developer an example of a successful Change Request with the USPS
  ''' </summary>
  ''' <returns>Returns <c>CarrierPickupChangeResponse</c> object populated 
  ''' with the response data.</returns>
  Public Function CarrierPickupChangeTestRequest2() As CarrierPickupChangeResponse

    Dim changeRecord As New CarrierPickupChangeRecord
    With changeRecord
      .FirstName = "John"
      .LastName = "Doe"
      .StreetAddress = "1390 Market Street"
      .City = "Houston"
      .State = "TX"
      .PhoneNumber = "(555) 555-1234"
      .PackageCountPriorityMail = 1
      .EstimatedWeight = 14
      .PackageLocation = PackageLocations.FrontDoor
      .ConfirmationNumber = "WTC123456789"
    End With

    Return m_Client.RequestChange(USPSUserIDLic, changeRecord, _
                               m_LicMgr, True)
  End Function
#End Region

#Region "OpenCarrierPickupInquiry"
  ''' <summary>
  '''   Returns information about a scheduled carrier pickup.  This method returns information about a 
  '''   carrier pickup request for a specific confirmation number.
  ''' </summary>
  '''<remarks><para>
  '''   Documentation for the USPS Carrier Pickup Web Service may be 
  '''   found at <a href="http://pe.usps.gov/text/pub125/pub125.htm#10">
  '''   http://pe.usps.gov/text/pub125/pub125.htm#10</a>.
  ''' </para></remarks>
  ''' <returns>Returns <c>CarrierPickupInquiryResponse </c> object populated with the response data.</returns>
  ''' <param name="InquiryRecord"> The CarrierPickupInquiryRecord object containing the confirmation number 
  '''   of the record to be inquired upon.</param>
  Public Function CarrierPickupInquiryRequest(ByVal InquiryRecord As CarrierPickupInquiryRecord) As CarrierPickupInquiryResponse
    Return m_Client.RequestInquiry(USPSUserIDLic, InquiryRecord, m_LicMgr, False)
  End Function
#End Region

#Region "CarrierPickupInquiryTestRequest1"
  ''' <summary>
  '''   This method demonstrates to the developer an example of a successful Inquiry Request with the USPS
  ''' </summary>
  ''' <returns>Returns <c>CarrierPickupInquiryResponse </c> object populated with the response data.</returns>
  Public Function CarrierPickupInquiryTestRequest1() As CarrierPickupInquiryResponse
    Dim inquiryRecord As New CarrierPickupInquiryRecord
    With inquiryRecord
      .Company = "ABC Corp."
      .SuiteOrApartment = "Suite 777"
      .StreetAddress = "1390 Market Street"
      .City = "Houston"
      .State = "TX"
      .Zip5 = "77058"
      .Zip4 = "1234"
      .ConfirmationNumber = "WTC123456789"
    End With

    Return m_Client.RequestInquiry(USPSUserIDLic, inquiryRecord, _
                                m_LicMgr, True)
  End Function
#End Region

#Region "CarrierPickupInquiryTestRequest2"
  ''' <summary>
  '''   This method demonstrates to the developer an example of a successful Inquiry Request with the USPS
  ''' </summary>
  ''' <returns>Returns <c>CarrierPickupInquiryResponse</c> object populated with 
  ''' the response data.</returns>
  Public Function CarrierPickupInquiryTestRequest2() As CarrierPickupInquiryResponse
    Dim inquiryRecord As New CarrierPickupInquiryRecord
    With inquiryRecord
      .StreetAddress = "1390 Market Street"
      .Zip5 = "77058"
      .ConfirmationNumber = "WTC123456789"
    End With

    Return m_Client.RequestInquiry(USPSUserIDLic, inquiryRecord, m_LicMgr, True)
  End Function
#End Region

#Region "Public Member Functions"

  Public ReadOnly Property Version() As String
    Get
      Return m_LibVersion
    End Get
  End Property

  Public Function UnlockComponent(ByVal Key As String) As Boolean
    ' The result comes straight from the validator, and so does the unlocked state that
    ' IsUnlocked later reports.
    Return m_LicMgr.ValidateKey(Key)
  End Function

  Public ReadOnly Property IsUnlocked() As Boolean
    Get
      Return m_LicMgr.IsDLLUnlocked
    End Get
  End Property
#End Region

#Region "Properties"
  Public Property ConnectionTimeout() As Integer
    Get
      ' VB "/" is floating division and CInt rounds. Values set through this property are whole
      ' seconds times 1000, so they read back exactly: 5 stores 5000 and returns 5.
      Return CInt(ServiceUtilities.RequestTimeoutMs / 1000)
    End Get
    Set(ByVal Value As Integer)
      'allowable range of 5-100 seconds

      If Not IsNothing(Value) Then
        ' Out-of-range values such as 3 or 150 are ignored without an exception, and the
        ' previous timeout stays in effect.
        If Value >= 5 AndAlso Value <= 100 Then
          ' RequestTimeoutMs is reached through the type name, so it is shared. Setting it on
          ' one service instance changes the timeout for every instance in the process.
          ServiceUtilities.RequestTimeoutMs = Value * 1000
        End If
      End If

    End Set
  End Property

  Public Property ProxyPort() As Integer
    Get
      ' The proxy settings live on ServiceUtilities.Proxy, reached through the type name, so
      ' they are shared by all instances in the same way as the timeout.
      Return ServiceUtilities.Proxy.ProxyPort
    End Get
    Set(ByVal Value As Integer)
      ' The port is stored without a range check, unlike ConnectionTimeout.
      ServiceUtilities.Proxy.ProxyPort = Value
    End Set
  End Property

  Public Property ProxyPassword() As String
    Get
      Return ServiceUtilities.Proxy.ProxyPassword
    End Get
    Set(ByVal Value As String)
      ServiceUtilities.Proxy.ProxyPassword = Value
    End Set
  End Property

  Public Property ProxyID() As String
    Get
      Return ServiceUtilities.Proxy.ProxyID
    End Get
    Set(ByVal Value As String)
      ServiceUtilities.Proxy.ProxyID = Value
    End Set
  End Property

  ''' <summary>
  ''' This switch sits alongside the address, port and credentials, which can be set in any order
  ''' before a request.
  ''' </summary>
  Public Property ProxyEnabled() As Boolean
    Get
      Return ServiceUtilities.Proxy.ProxyEnabled
    End Get
    Set(ByVal Value As Boolean)
      ServiceUtilities.Proxy.ProxyEnabled = Value
    End Set
  End Property

  Public Property ProxyDomain() As String
    Get
      Return ServiceUtilities.Proxy.ProxyDomain
    End Get
    Set(ByVal Value As String)
      ServiceUtilities.Proxy.ProxyDomain = Value
    End Set
  End Property

  Public Property ProxyAddress() As String
    Get
      Return ServiceUtilities.Proxy.ProxyAddress
    End Get
    Set(ByVal Value As String)
      ServiceUtilities.Proxy.ProxyAddress = Value
    End Set
  End Property

  ''' <summary>
  ''' Unlike the proxy and timeout settings, the user ID is per instance. It goes through
  ''' UspsLicense, so Nothing is ignored and surrounding spaces are trimmed.
  ''' </summary>
  Public Property USPSUserID() As String
    Get
      Return USPSUserIDLic.USPSUserID
    End Get
    Set(ByVal Value As String)
      USPSUserIDLic.USPSUserID = Value
    End Set
  End Property
#End Region

End Class
