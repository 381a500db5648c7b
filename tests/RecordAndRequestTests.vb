' The stand-in and the process-wide proxy, timeout and certificate settings are shared, so tests run
' one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The record rules and the checks a request makes before anything is sent; none of these needs a
''' server.
''' </summary>
Public Class RecordAndRequestTests

    ''' <summary>
    ''' A nine-digit ZIP, with or without a dash, is split into Zip5 and Zip4; a five-digit ZIP
    ''' leaves Zip4 empty.
    ''' </summary>
    <Fact>
    Public Sub ZipCodesSplitIntoZip5AndZip4()
        Dim Dashed As New CarrierPickupAvailabilityRecord With {.Zip5 = "77058-1234"}
        Assert.Equal({"77058", "1234"}, {Dashed.Zip5, Dashed.Zip4})
        Dim NineDigits As New CarrierPickupAvailabilityRecord With {.Zip5 = "770581234"}
        Assert.Equal({"77058", "1234"}, {NineDigits.Zip5, NineDigits.Zip4})
        Dim FiveDigits As New CarrierPickupAvailabilityRecord With {.Zip5 = "77058"}
        Assert.Equal({"77058", ""}, {FiveDigits.Zip5, FiveDigits.Zip4})
        ' Setting Zip4 alone leaves Zip5 empty.
        Dim FourDigits As New CarrierPickupAvailabilityRecord With {.Zip4 = "1234"}
        Assert.Equal({"", "1234"}, {FourDigits.Zip5, FourDigits.Zip4})
    End Sub

    <Fact>
    Public Sub PhoneNumbersAreFormattedOrCleared()
        ' Punctuated ten-digit input is reformatted; input with a leading 1 has eleven digits and
        ' is cleared rather than trimmed.
        Dim Record As New CarrierPickupScheduleRecord With {.PhoneNumber = "555.012.3456"}
        Assert.Equal("(555) 012-3456", Record.PhoneNumber)
        Record.PhoneNumber = "+1 555 012 3456"
        Assert.Equal("", Record.PhoneNumber)
    End Sub

    <Fact>
    Public Sub RequestsAreCheckedInOrderBeforeSending()
        ' A new service has no user ID and is locked; the checks run in this order: record,
        ' packages, user ID, unlock.
        Dim Service As New USPSCarrierPickupService
        Assert.Equal("INVALID ADDRESS RECORD DETECTED", Service.CarrierPickupAvailabilityRequest(New CarrierPickupAvailabilityRecord).TransactionErrorMessage)
        Assert.Equal("INVALID SCHEDULE RECORD DETECTED", Service.CarrierPickupScheduleRequest(New CarrierPickupScheduleRecord).TransactionErrorMessage)

        ' The address is complete, but only other packages are given, so the package check is the
        ' first to fail.
        Dim Schedule As New CarrierPickupScheduleRecord With {.StreetAddress = "1390 Market Street", .Zip5 = "77058", .PackageCountOtherPackages = 2}
        Assert.Equal("TRANSACTION REQUIRES AT LEAST ONE EXPRESS MAIL OR PRIORITY MAIL PACKAGE", Service.CarrierPickupScheduleRequest(Schedule).TransactionErrorMessage)

        Schedule.PackageCountPriorityMail = 1
        ' A user ID made only of spaces counts as invalid.
        Service.USPSUserID = "   "
        Assert.Equal("INVALID USPS USER ID IN LICENSE OBJECT", Service.CarrierPickupScheduleRequest(Schedule).TransactionErrorMessage)

        Service.USPSUserID = "TESTUSER"
        ' Every check but the licence passes, so the request fails without contacting any server.
        Dim Response As CarrierPickupScheduleResponse = Service.CarrierPickupScheduleRequest(Schedule)
        Assert.False(Response.TransactionSuccessful)
        Assert.Equal("DLL HAS NOT BEEN UNLOCKED", Response.TransactionErrorMessage)
    End Sub

    <Fact>
    Public Sub MadeUpKeyDoesNotUnlock()
        Dim Service As New USPSCarrierPickupService
        Assert.False(Service.UnlockComponent("MADEUP_a2V5"))
        Assert.False(Service.IsUnlocked)
    End Sub

    ''' <summary>
    ''' Values outside 5 to 100 are ignored and keep the previous value, so 3 and 150 both leave
    ''' 100.
    ''' </summary>
    <Fact>
    Public Sub ConnectionTimeoutKeepsFiveToOneHundredSeconds()
        Dim Service As New USPSCarrierPickupService
        Service.ConnectionTimeout = 5
        Assert.Equal(5, Service.ConnectionTimeout)
        Service.ConnectionTimeout = 100
        Service.ConnectionTimeout = 3
        Assert.Equal(100, Service.ConnectionTimeout)
        Service.ConnectionTimeout = 150
        Assert.Equal(100, Service.ConnectionTimeout)
    End Sub

End Class
