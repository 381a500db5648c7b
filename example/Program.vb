''' <summary>
''' The library as a caller uses it: unlock with the licence key, then check a pickup address,
''' schedule a pickup there, inquire on it and cancel it.
''' dotnet run --project example -- &lt;licence key&gt; &lt;USPS user ID&gt; &lt;proxy address&gt; &lt;proxy port&gt; &lt;proxy ID&gt; &lt;proxy password&gt;
''' </summary>
Module Program
    ''' <summary>
    ''' The one service instance that Main and ConfigureCarrierPickup share; it is only created in
    ''' ConfigureCarrierPickup, so that call has to come before UnlockComponent and every request.
    ''' </summary>
    Private m_PickupSvc As USPSCarrierPickupService

    Sub Main(ByVal Args As String())
        ' The six arguments are read by position, in the order the usage line gives; any other
        ' count ends the process with exit code 2 before anything is configured.
        If Args.Length <> 6 Then
            Console.Error.WriteLine("USAGE: USPSCarrierPickupExample <licence key> <USPS user ID> <proxy address> <proxy port> <proxy ID> <proxy password>")
            Environment.Exit(2)
        End If
        ConfigureCarrierPickup(Args)
        ' The result of UnlockComponent is not checked here, so a bad key only shows on the next
        ' line as IsUnlocked False; the requests that follow still run and report their own
        ' failure.
        m_PickupSvc.UnlockComponent(Args(0))
        Console.WriteLine("IsUnlocked: " & m_PickupSvc.IsUnlocked & ", Version: " & m_PickupSvc.Version)

        ' The address check runs first; Report prints the outcome, and the pickup day and route
        ' are printed whether or not the call succeeded.
        Dim Availability As CarrierPickupAvailabilityResponse = m_PickupSvc.CarrierPickupAvailabilityRequest(New CarrierPickupAvailabilityRecord With {
            .StreetAddress = "1390 Market Street", .City = "Houston", .State = "TX", .Zip5 = "77058"})
        Report("Availability", Availability.TransactionSuccessful, Availability.TransactionErrorMessage)
        Console.WriteLine("  Pickup day: " & Availability.PickupDayOfWeek & " " & Availability.PickupDate & ", route: " & Availability.CarrierCodeFriendlyName)

        ' At least one Express Mail or Priority Mail package is needed to schedule; here that is 2
        ' Priority Mail.
        Dim Schedule As CarrierPickupScheduleResponse = m_PickupSvc.CarrierPickupScheduleRequest(New CarrierPickupScheduleRecord With {
            .FirstName = "John", .LastName = "Doe", .StreetAddress = "1390 Market Street", .City = "Houston", .State = "TX", .Zip5 = "77058",
            .PhoneNumber = "(555) 555-1234", .PackageCountPriorityMail = 2, .EstimatedWeight = 14,
            .PackageLocation = USPSCarrierPickupService.PackageLocations.FrontDoor})
        Report("Schedule", Schedule.TransactionSuccessful, Schedule.TransactionErrorMessage)
        Console.WriteLine("  Confirmation number: " & Schedule.ConfirmationNumber & ", pickup day: " & Schedule.PickupDayOfWeek & " " & Schedule.PickupDate)

        ' Inquiry and cancel find the pickup by the confirmation number the schedule call
        ' returned, together with the street address and ZIP.
        Dim Inquiry As CarrierPickupInquiryResponse = m_PickupSvc.CarrierPickupInquiryRequest(New CarrierPickupInquiryRecord With {
            .StreetAddress = "1390 Market Street", .Zip5 = "77058", .ConfirmationNumber = Schedule.ConfirmationNumber})
        Report("Inquiry", Inquiry.TransactionSuccessful, Inquiry.TransactionErrorMessage)
        Console.WriteLine("  " & Inquiry.FirstName & " " & Inquiry.LastName & ", " & Inquiry.PackageCountPriorityMail & " Priority Mail, " & Inquiry.EstimatedWeight & " lb, " & Inquiry.PackageLocation)

        Dim Cancel As CarrierPickupCancelResponse = m_PickupSvc.CarrierPickupCancelRequest(New CarrierPickupCancelRecord With {
            .StreetAddress = "1390 Market Street", .Zip5 = "77058", .ConfirmationNumber = Schedule.ConfirmationNumber})
        Report("Cancel", Cancel.TransactionSuccessful, Cancel.TransactionErrorMessage)
        Console.WriteLine("  Status: " & Cancel.Status)
    End Sub

    Private Sub ConfigureCarrierPickup(ByVal Args As String())
        Try
            ' Built inside the Try, so a failing constructor or setter ends the process with exit
            ' code 1 instead of an unhandled exception.
            m_PickupSvc = New USPSCarrierPickupService

            '---- Set global settings for the web requests.
            m_PickupSvc.ConnectionTimeout = 5
            ' With the proxy enabled, an empty proxy ID, password or address fails each request
            ' with its own message, as the tests show.
            m_PickupSvc.ProxyEnabled = True
            m_PickupSvc.ProxyAddress = Args(2)
            m_PickupSvc.ProxyDomain = ""
            m_PickupSvc.ProxyID = Args(4)
            ' CInt throws on a port that is not a number, and the Catch below turns that into exit
            ' code 1.
            m_PickupSvc.ProxyPort = CInt(Args(3))
            m_PickupSvc.ProxyPassword = Args(5)

            '---- The USPS User ID must be set up with the USPS
            '     prior to making any requests.
            m_PickupSvc.USPSUserID = Args(1)

        Catch ex As Exception
            Console.Error.WriteLine("ConfigureCarrierPickup: " & ex.Message)
            Environment.Exit(1)
        End Try
    End Sub

    ''' <summary>
    ''' Quotes the error message so that an empty one still shows, as "".
    ''' </summary>
    Private Sub Report(ByVal Request As String, ByVal Successful As Boolean, ByVal ErrorMessage As String)
        Console.WriteLine(Request & ": TransactionSuccessful " & Successful & ", TransactionErrorMessage """ & ErrorMessage & """")
    End Sub
End Module
