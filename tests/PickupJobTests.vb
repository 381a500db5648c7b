''' <summary>
''' The pickup jobs run as a caller runs them: a USPSCarrierPickupService with a user ID and the
''' proxy settings pointing at the stand-in of stubs/, started fresh for each test. The tests reach
''' past the licence check by their own reflection call.
''' </summary>
Public Class PickupJobTests
    Implements IDisposable

    Private Const csUSER_ID As String = "TESTUSER"
    Private Const csPROXY_ID As String = "pickup-proxy"
    Private Const csPROXY_PASSWORD As String = "proxy-secret"

    Private m_StandIn As UspsWebToolsServer
    Private m_Service As USPSCarrierPickupService

    Public Sub New()
        StartStandIn()
    End Sub

    ''' <summary>
    ''' Starts a stand-in with no pickups, trusts its certificate alone, and points a new unlocked
    ''' service at it.
    ''' </summary>
    Private Sub StartStandIn()
        If Not IsNothing(m_StandIn) Then m_StandIn.Stop()
        ' Port 0 lets the system pick a free port, which the proxy settings read back through Port
        ' below; the temporary file only receives the PEM copy of the certificate.
        m_StandIn = UspsWebToolsServer.Start(0, Path.GetTempFileName(), csUSER_ID, csPROXY_ID, csPROXY_PASSWORD)
        Dim Trusted As Byte() = m_StandIn.Certificate.RawData
        ServicePointManager.ServerCertificateValidationCallback = Function(Sender, Certificate, Chain, Errors) Not IsNothing(Certificate) AndAlso Certificate.GetRawCertData().AsSpan().SequenceEqual(Trusted)

        m_Service = New USPSCarrierPickupService
        m_Service.USPSUserID = csUSER_ID
        m_Service.ProxyEnabled = True
        m_Service.ProxyAddress = "127.0.0.1"
        m_Service.ProxyPort = m_StandIn.Port
        m_Service.ProxyDomain = ""
        m_Service.ProxyID = csPROXY_ID
        m_Service.ProxyPassword = csPROXY_PASSWORD
        ' Reaches the service's private licence object by field name; if that field is renamed,
        ' GetField returns Nothing and the call throws before any test runs.
        Dim Licence As Object = GetType(USPSCarrierPickupService).GetField("m_LicMgr", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m_Service)
        ' Marks the licence unlocked and evaluations off, so requests get past the unlock check
        ' that otherwise fails with DLL HAS NOT BEEN UNLOCKED.
        Licence.GetType().GetField("m_UnlockDLL", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Licence, True)
        Licence.GetType().GetField("m_EnableEvaluations", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Licence, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_StandIn.Stop()
    End Sub

    Private Function Schedule() As CarrierPickupScheduleResponse
        Return m_Service.CarrierPickupScheduleRequest(New CarrierPickupScheduleRecord With {
            .FirstName = "Jane", .LastName = "Roe", .StreetAddress = "12 Elm Street", .City = "Houston", .State = "TX",
            .PhoneNumber = "5550123456", .PackageCountExpressMail = 1, .PackageCountPriorityMail = 2, .EstimatedWeight = 9,
            .PackageLocation = USPSCarrierPickupService.PackageLocations.BackDoor})
    End Function

    <Fact>
    Public Sub AvailabilityEchoesAddressWithPickupDay()
        ' State is sent in lower case; the response gives every address field in upper case.
        Dim Response As CarrierPickupAvailabilityResponse = m_Service.CarrierPickupAvailabilityRequest(New CarrierPickupAvailabilityRecord With {.StreetAddress = "1390 Market Street", .SuiteOrApartment = "Apt #4", .City = "Houston", .State = "tx", .Zip5 = "77058"})
        Assert.True(Response.TransactionSuccessful, Response.TransactionErrorMessage)
        Assert.Equal({"1390 MARKET STREET", "APT #4", "HOUSTON", "TX", "77058"}, {Response.StreetAddress, Response.SuiteOrApartment, Response.City, Response.State, Response.Zip5})
        Dim PickupDay As Date = Date.ParseExact(Response.PickupDate, "MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
        Assert.True(PickupDay > Date.Today)
        Assert.Equal(PickupDay.DayOfWeek.ToString().ToUpper(), Response.PickupDayOfWeek)
        Assert.Equal("CITY", Response.CarrierCodeFriendlyName)
    End Sub

    <Fact>
    Public Sub ScheduleGivesConfirmationAndReadsBackPackages()
        Dim Response As CarrierPickupScheduleResponse = Schedule()
        Assert.True(Response.TransactionSuccessful, Response.TransactionErrorMessage)
        Assert.Matches("^WTC\d{9}$", Response.ConfirmationNumber)
        Assert.Equal({1, 2, 0, 9}, {Response.PackageCountExpressMail, Response.PackageCountPriorityMail, Response.PackageCountOtherPackages, Response.EstimatedWeight})
        Assert.Equal("BACK DOOR", Response.PackageLocation)
        Assert.Equal("(555) 012-3456", Response.PhoneNumber)
    End Sub

    <Fact>
    Public Sub ChangeInquireAndCancelScheduledPickup()
        Dim Confirmation As String = Schedule().ConfirmationNumber

        Dim Change As CarrierPickupChangeResponse = m_Service.CarrierPickupChangeRequest(New CarrierPickupChangeRecord With {
            .ConfirmationNumber = Confirmation, .FirstName = "Jane", .LastName = "Roe", .StreetAddress = "12 Elm Street", .Zip5 = "77058",
            .PackageCountPriorityMail = 4, .EstimatedWeight = 20, .PackageLocation = USPSCarrierPickupService.PackageLocations.Office, .SpecialInstructions = "Ask at the desk"})
        Assert.True(Change.TransactionSuccessful, Change.TransactionErrorMessage)
        Assert.Equal({0, 4, 20}, {Change.PackageCountExpressMail, Change.PackageCountPriorityMail, Change.EstimatedWeight})
        Assert.Equal("PICKUP CHANGED", Change.Status)

        Dim Inquiry As CarrierPickupInquiryResponse = m_Service.CarrierPickupInquiryRequest(New CarrierPickupInquiryRecord With {.ConfirmationNumber = Confirmation, .StreetAddress = "12 Elm Street", .Zip5 = "77058"})
        Assert.True(Inquiry.TransactionSuccessful, Inquiry.TransactionErrorMessage)
        Assert.Equal({"OFFICE", "ASK AT THE DESK", "77058", Confirmation}, {Inquiry.PackageLocation, Inquiry.SpecialInstructions, Inquiry.Zip5, Inquiry.ConfirmationNumber})

        Dim Cancel As CarrierPickupCancelResponse = m_Service.CarrierPickupCancelRequest(New CarrierPickupCancelRecord With {.ConfirmationNumber = Confirmation, .StreetAddress = "12 Elm Street", .Zip5 = "77058"})
        Assert.True(Cancel.TransactionSuccessful, Cancel.TransactionErrorMessage)
        Assert.Equal({"PICKUP CANCELLED", Confirmation, "12 ELM STREET"}, {Cancel.Status, Cancel.ConfirmationNumber, Cancel.StreetAddress})
    End Sub

    ''' <summary>
    ''' The samples change, inquire on and cancel WTC123456789, the first pickup a stand-in
    ''' schedules; both cancel samples cancel it, so the second runs on a fresh stand-in.
    ''' </summary>
    <Fact>
    Public Sub SampleRequestsSucceedOnTestEndpoint()
        ' Order matters: the first schedule sample creates WTC123456789, which the change, inquiry
        ' and first cancel samples use; a second cancel on it would fail as already cancelled.
        Dim Responses As New List(Of Object) From {
            m_Service.CarrierPickupAvailabilityTestRequest1(), m_Service.CarrierPickupAvailabilityTestRequest2(),
            m_Service.CarrierPickupScheduleTestRequest1(), m_Service.CarrierPickupScheduleTestRequest2(),
            m_Service.CarrierPickupChangeTestRequest1(), m_Service.CarrierPickupChangeTestRequest2(),
            m_Service.CarrierPickupInquiryTestRequest1(), m_Service.CarrierPickupInquiryTestRequest2(),
            m_Service.CarrierPickupCancelTestRequest1()}
        StartStandIn()
        Responses.Add(m_Service.CarrierPickupScheduleTestRequest2())
        Responses.Add(m_Service.CarrierPickupCancelTestRequest2())
        ' Responses are held as Object, so the properties here are read by late binding, which
        ' needs Option Strict Off.
        For Each Response As Object In Responses
            Assert.True(Response.TransactionSuccessful, Response.TransactionErrorMessage)
            Assert.StartsWith("https://secure.shippingapis.com/ShippingAPITest.dll?", Response.RequestXMLDoc)
        Next
        Assert.Equal("WTC123456789", CStr(Responses(2).ConfirmationNumber))
    End Sub

    <Fact>
    Public Sub ServiceAndProxyErrorsFailTheTransaction()
        m_Service.USPSUserID = "SOMEONE ELSE"
        Dim Availability As CarrierPickupAvailabilityResponse = m_Service.CarrierPickupAvailabilityTestRequest2()
        Assert.False(Availability.TransactionSuccessful)
        Assert.Equal("AUTHORIZATION FAILURE: USERID IS NOT VALID", Availability.TransactionErrorMessage)

        m_Service.USPSUserID = csUSER_ID
        Dim Inquiry As CarrierPickupInquiryResponse = m_Service.CarrierPickupInquiryTestRequest2()
        Assert.False(Inquiry.TransactionSuccessful)
        Assert.Equal("CONFIRMATION NUMBER WTC123456789 WAS NOT FOUND", Inquiry.TransactionErrorMessage)

        ' The proxy answers 407, and the service reports it as a general communication error
        ' rather than the proxy's status.
        m_Service.ProxyPassword = "wrong"
        Availability = m_Service.CarrierPickupAvailabilityTestRequest2()
        Assert.False(Availability.TransactionSuccessful)
        Assert.Equal("ERROR COMMUNICATING WITH USPS", Availability.TransactionErrorMessage)
    End Sub

    <Fact>
    Public Sub IncompleteProxySettingsStopTheRequest()
        ' Each setting is restored before the next is cleared, so that only one proxy setting is
        ' missing for each check.
        m_Service.ProxyID = ""
        Assert.Equal("PROXY ID IS REQUIRED WHEN PROXY IS ENABLED", m_Service.CarrierPickupAvailabilityTestRequest2().TransactionErrorMessage)
        m_Service.ProxyID = csPROXY_ID
        m_Service.ProxyPassword = ""
        Assert.Equal("PROXY PASSWORD IS REQUIRED WHEN PROXY IS ENABLED", m_Service.CarrierPickupAvailabilityTestRequest2().TransactionErrorMessage)
        m_Service.ProxyPassword = csPROXY_PASSWORD
        m_Service.ProxyAddress = ""
        Assert.Equal("PROXY ADDRESS IS REQUIRED", m_Service.CarrierPickupAvailabilityTestRequest2().TransactionErrorMessage)
    End Sub

End Class
