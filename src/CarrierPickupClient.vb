' Builds, sends and parses five carrier pickup calls (availability, schedule, cancel, change and
' inquiry) against the USPS Web Tools endpoints held in the constants below. Each Request method
' runs the same pipeline on a fresh TransactionContext: revalidate the license, check the input
' record, check the license and unlock state, let PopulateRequest write the URL plus XML into
' RequestBody, let ServiceUtilities.FetchUspsResponse fill XMLResponse, then let
' PopulateTransactionMessage and ExtractResponse turn that reply into a typed response. The
' IsError flag and TransactionErrorMessage on that context are the shared state;
' PopulateTransactionMessage and ExtractResponse do nothing once IsError is set. On any failure
' PopulateErrorResponse rebuilds the response from the input record, and both paths finish by
' copying the raw request and response text onto the result.
Imports System.Xml

Friend Class CarrierPickupClient
    ''' <summary>
    ''' Each operation has a TEST constant pointing at ShippingAPITest.dll and a PROD constant
    ''' pointing at ShippingAPI.dll for the same API name. PopulateRequest picks one of the pair
    ''' from ab_ForceTestServer and appends the request XML straight after the trailing "XML=", so
    ''' every constant must keep ending in that text.
    ''' </summary>
    Private Const gs_AVAIL_TEST As String = "https://secure.shippingapis.com/ShippingAPITest.dll?API=CarrierPickupAvailability&XML="
    Private Const gs_AVAIL_PROD As String = "https://secure.shippingapis.com/ShippingAPI.dll?API=CarrierPickupAvailability&XML="

    ''' <summary>
    ''' Schedule endpoints, read only by the CarrierPickupScheduleRecord overload of
    ''' PopulateRequest.
    ''' </summary>
    Private Const gs_SCHD_TEST As String = "https://secure.shippingapis.com/ShippingAPITest.dll?API=CarrierPickupSchedule&XML="
    Private Const gs_SCHD_PROD As String = "https://secure.shippingapis.com/ShippingAPI.dll?API=CarrierPickupSchedule&XML="

    ''' <summary>
    ''' Cancel endpoints, read only by the CarrierPickupCancelRecord overload of PopulateRequest.
    ''' </summary>
    Private Const gs_CANCEL_TEST As String = "https://secure.shippingapis.com/ShippingAPITest.dll?API=CarrierPickupCancel&XML="
    Private Const gs_CANCEL_PROD As String = "https://secure.shippingapis.com/ShippingAPI.dll?API=CarrierPickupCancel&XML="

    ''' <summary>
    ''' Change endpoints, read only by the CarrierPickupChangeRecord overload of PopulateRequest.
    ''' </summary>
    Private Const gs_CHANGE_TEST As String = "https://secure.shippingapis.com/ShippingAPITest.dll?API=CarrierPickupChange&XML="
    Private Const gs_CHANGE_PROD As String = "https://secure.shippingapis.com/ShippingAPI.dll?API=CarrierPickupChange&XML="

    ''' <summary>
    ''' Inquiry endpoints, read only by the CarrierPickupInquiryRecord overload of PopulateRequest.
    ''' </summary>
    Private Const gs_INQUIRY_TEST As String = "https://secure.shippingapis.com/ShippingAPITest.dll?API=CarrierPickupInquiry&XML="
    Private Const gs_INQUIRY_PROD As String = "https://secure.shippingapis.com/ShippingAPI.dll?API=CarrierPickupInquiry&XML="

#Region "Make Call"
#Region "Make Request"
    '  **** AVAILABILITY ****
    Friend Function RequestAvailability(ByVal ao_License As UspsLicense, ByVal ao_CarrierPickupAvailabilityRecord As CarrierPickupAvailabilityRecord, ByVal s_SystemInfo As LicenseValidator, ByVal ab_ForceTestServer As Boolean) As CarrierPickupAvailabilityResponse
        ' lo_rsp stays Nothing until ExtractResponse or PopulateErrorResponse assigns it. Every
        ' branch below either sets IsError, which sends control to PopulateErrorResponse, or
        ' reaches ExtractResponse, which assigns a new response before parsing or sets IsError in
        ' its Catch, so lo_rsp is set by the time it is read after the If block.
        Dim lo_rsp As CarrierPickupAvailabilityResponse = Nothing
        ' A new context per call holds RequestBody, XMLResponse, IsError and
        ' TransactionErrorMessage, so nothing from an earlier request leaks into this one.
        Dim lo_Transaction As New TransactionContext

        ' Called first on every request, before the record is inspected, so it runs even for calls
        ' that are rejected a few lines later; the unlock state is only read afterwards through
        ' IsDLLUnlocked.
        s_SystemInfo.RevalidateLicense()

        'Validate input
        If Validate(ao_CarrierPickupAvailabilityRecord) Then
            ' Validate returns True when the record must be rejected: it is Nothing, or its base
            ' address reports IsEmpty. Because Validate takes the record ByRef, a Nothing argument
            ' is replaced here by a new empty record, which lets PopulateErrorResponse read
            ' BaseAddressRecord later without dereferencing Nothing.
            lo_Transaction.IsError = True
            lo_Transaction.TransactionErrorMessage = "INVALID ADDRESS RECORD DETECTED"
        Else
            ' TransactionErrorMessage is handed to the license check, and this branch sets no text
            ' of its own, so the message the caller sees is whatever that property holds after
            ' ao_License.Validate returns.
            If Not (ao_License.Validate(lo_Transaction.TransactionErrorMessage)) Then
                lo_Transaction.IsError = True
            Else
                'See if the DLL has been unlocked
                If Not (s_SystemInfo.IsDLLUnlocked) Then
                    ' The unlock check is the last local gate; a request is built and sent only
                    ' when the record, the license and the unlock state all pass.
                    lo_Transaction.IsError = True
                    lo_Transaction.TransactionErrorMessage = "DLL HAS NOT BEEN UNLOCKED"
                Else
                    ' The order of these four calls matters: RequestBody must hold the full URL
                    ' and XML before the context is handed to the fetch, and
                    ' PopulateTransactionMessage must run before ExtractResponse so that a USPS
                    ' Error reply sets IsError and ExtractResponse then skips parsing it.
                    PopulateRequest(lo_Transaction, ao_CarrierPickupAvailabilityRecord, ao_License, ab_ForceTestServer)
                    ServiceUtilities.FetchUspsResponse(lo_Transaction)
                    PopulateTransactionMessage(lo_Transaction)
                    ExtractResponse(lo_Transaction, lo_rsp)
                End If
            End If
        End If

        ' On error the response is rebuilt from the input record, which also discards any partly
        ' filled object ExtractResponse created before an exception moved it into its Catch.
        If lo_Transaction.IsError Then
            PopulateErrorResponse(lo_Transaction, lo_rsp, ao_CarrierPickupAvailabilityRecord)
        Else
            ' Only reached when no step set IsError, so the flag means the record passed, the
            ' license passed and the reply parsed without an Error node or exception. The member
            ' name for this flag differs between response types.
            lo_rsp._successful = True
        End If

        ' Request and response text are copied on both paths, so a caller can inspect what was
        ' sent and received even when the call failed. RequestXml holds the endpoint URL followed
        ' by the XML, not the XML alone.
        lo_rsp.RequestXml = lo_Transaction.RequestBody.ToString
        lo_rsp.ResponseXml = lo_Transaction.XMLResponse.OuterXml
        Return lo_rsp
    End Function

    ' **** SCHEDULE ****
    Friend Function RequestSchedule(ByVal ao_License As UspsLicense, ByVal ao_CarrierPickupScheduleRecord As CarrierPickupScheduleRecord, ByVal s_SystemInfo As LicenseValidator, ByVal ab_ForceTestServer As Boolean) As CarrierPickupScheduleResponse
        ' Same pipeline as RequestAvailability, with one extra input rule checked between the
        ' record check and the license check; the response members are written through their
        ' underscore fields.
        Dim lo_rsp As CarrierPickupScheduleResponse = Nothing
        Dim lo_Transaction As New TransactionContext

        s_SystemInfo.RevalidateLicense()

        'Validate input
        If Validate(ao_CarrierPickupScheduleRecord) Then
            lo_Transaction.IsError = True
            ' The schedule wording is used here, while availability, cancel and inquiry use the
            ' address wording for the same Validate failure.
            lo_Transaction.TransactionErrorMessage = "INVALID SCHEDULE RECORD DETECTED"
        ElseIf ao_CarrierPickupScheduleRecord.PackageCountExpressMail = 0 AndAlso ao_CarrierPickupScheduleRecord.PackageCountPriorityMail = 0 Then
            ' Reached only when Validate passed, because this is an ElseIf. International and
            ' other-package counts do not satisfy the rule: Express 0, Priority 0, International 3
            ' is rejected with this message, while Express 0, Priority 1 goes on to the license
            ' check.
            lo_Transaction.IsError = True
            lo_Transaction.TransactionErrorMessage = "TRANSACTION REQUIRES AT LEAST ONE EXPRESS MAIL OR PRIORITY MAIL PACKAGE"
        Else
            ' As in RequestAvailability, the license check supplies the message text through
            ' TransactionErrorMessage and this branch only raises IsError.
            If Not (ao_License.Validate(lo_Transaction.TransactionErrorMessage)) Then
                lo_Transaction.IsError = True
            Else
                'See if the DLL has been unlocked
                If Not (s_SystemInfo.IsDLLUnlocked) Then
                    lo_Transaction.IsError = True
                    lo_Transaction.TransactionErrorMessage = "DLL HAS NOT BEEN UNLOCKED"
                Else
                    ' The static type of the record selects the overloads here, so a schedule
                    ' record always goes to the schedule endpoint, the schedule request builder
                    ' and the schedule parser.
                    PopulateRequest(lo_Transaction, ao_CarrierPickupScheduleRecord, ao_License, ab_ForceTestServer)
                    ServiceUtilities.FetchUspsResponse(lo_Transaction)
                    PopulateTransactionMessage(lo_Transaction)
                    ExtractResponse(lo_Transaction, lo_rsp)
                End If
            End If
        End If

        If lo_Transaction.IsError Then
            ' The schedule error response echoes the whole input record through its Duplicate into
            ' _scheduleChange, not only the address.
            PopulateErrorResponse(lo_Transaction, lo_rsp, ao_CarrierPickupScheduleRecord)
        Else
            ' Set only after a clean parse; the error branch leaves this flag at its default.
            lo_rsp._transactionSuccessful = True
        End If
        ' Same copy as in RequestAvailability, written here through the underscore fields of the
        ' schedule response.
        lo_rsp._requestXml = lo_Transaction.RequestBody.ToString
        lo_rsp._responseXml = lo_Transaction.XMLResponse.OuterXml
        Return lo_rsp
    End Function

    ' **** CANCEL ****
    Friend Function RequestCancel(ByVal ao_License As UspsLicense, ByVal ao_CarrierPickupCancelRecord As CarrierPickupCancelRecord, ByVal s_SystemInfo As LicenseValidator, ByVal ab_ForceTestServer As Boolean) As CarrierPickupCancelResponse
        ' Same pipeline as RequestAvailability: a rejected record gets the address wording and no
        ' package-count rule applies, since a cancel request carries only the address and a
        ' confirmation number.
        Dim lo_rsp As CarrierPickupCancelResponse = Nothing
        Dim lo_Transaction As New TransactionContext

        s_SystemInfo.RevalidateLicense()

        'Validate input
        If Validate(ao_CarrierPickupCancelRecord) Then
            lo_Transaction.IsError = True
            lo_Transaction.TransactionErrorMessage = "INVALID ADDRESS RECORD DETECTED"
        Else
            ' The license check reports its own message through TransactionErrorMessage; this
            ' branch only raises IsError.
            If Not (ao_License.Validate(lo_Transaction.TransactionErrorMessage)) Then
                lo_Transaction.IsError = True
            Else
                'See if the DLL has been unlocked
                If Not (s_SystemInfo.IsDLLUnlocked) Then
                    lo_Transaction.IsError = True
                    lo_Transaction.TransactionErrorMessage = "DLL HAS NOT BEEN UNLOCKED"
                Else
                    ' Resolves to the cancel overloads through the CarrierPickupCancelRecord type
                    ' of the argument.
                    PopulateRequest(lo_Transaction, ao_CarrierPickupCancelRecord, ao_License, ab_ForceTestServer)
                    ServiceUtilities.FetchUspsResponse(lo_Transaction)
                    PopulateTransactionMessage(lo_Transaction)
                    ExtractResponse(lo_Transaction, lo_rsp)
                End If
            End If
        End If

        If lo_Transaction.IsError Then
            ' The cancel error response also carries the input ConfirmationNumber next to the
            ' echoed address.
            PopulateErrorResponse(lo_Transaction, lo_rsp, ao_CarrierPickupCancelRecord)
        Else
            ' The cancel response exposes Successful, RequestXml and ResponseXml without
            ' underscores, unlike the schedule, change and inquiry responses.
            lo_rsp.Successful = True
        End If

        lo_rsp.RequestXml = lo_Transaction.RequestBody.ToString
        lo_rsp.ResponseXml = lo_Transaction.XMLResponse.OuterXml
        Return lo_rsp
    End Function

    ' **** CHANGE ****
    Friend Function RequestChange(ByVal ao_License As UspsLicense, ByVal ao_CarrierPickupChangeRecord As CarrierPickupChangeRecord, ByVal s_SystemInfo As LicenseValidator, ByVal ab_ForceTestServer As Boolean) As CarrierPickupChangeResponse
        ' Mirrors RequestSchedule, including the rule that at least one Express Mail or Priority
        ' Mail package is present; the change overload of Validate additionally passes
        ' ConfirmationNumber to ServiceUtilities.SanitizeInput before the address check.
        Dim lo_rsp As CarrierPickupChangeResponse = Nothing
        Dim lo_Transaction As New TransactionContext

        s_SystemInfo.RevalidateLicense()

        'Validate input
        If Validate(ao_CarrierPickupChangeRecord) Then
            lo_Transaction.IsError = True
            ' A rejected change record reports the same text as a rejected schedule record.
            lo_Transaction.TransactionErrorMessage = "INVALID SCHEDULE RECORD DETECTED"
        ElseIf ao_CarrierPickupChangeRecord.PackageCountExpressMail = 0 AndAlso ao_CarrierPickupChangeRecord.PackageCountPriorityMail = 0 Then
            ' Same rule as in RequestSchedule: with Express 0 and Priority 0 the change is refused
            ' here no matter what the International or OtherPackages counts hold.
            lo_Transaction.IsError = True
            lo_Transaction.TransactionErrorMessage = "TRANSACTION REQUIRES AT LEAST ONE EXPRESS MAIL OR PRIORITY MAIL PACKAGE"
        Else
            If Not (ao_License.Validate(lo_Transaction.TransactionErrorMessage)) Then
                lo_Transaction.IsError = True
            Else
                'See if the DLL has been unlocked
                If Not (s_SystemInfo.IsDLLUnlocked) Then
                    lo_Transaction.IsError = True
                    lo_Transaction.TransactionErrorMessage = "DLL HAS NOT BEEN UNLOCKED"
                Else
                    ' Resolves to the change overloads, which send the full schedule body plus the
                    ' ConfirmationNumber of the pickup being changed.
                    PopulateRequest(lo_Transaction, ao_CarrierPickupChangeRecord, ao_License, ab_ForceTestServer)
                    ServiceUtilities.FetchUspsResponse(lo_Transaction)
                    PopulateTransactionMessage(lo_Transaction)
                    ExtractResponse(lo_Transaction, lo_rsp)
                End If
            End If
        End If

        If lo_Transaction.IsError Then
            ' The change error response echoes the input record into _scheduleChange and keeps its
            ' ConfirmationNumber in _confirmationNumber.
            PopulateErrorResponse(lo_Transaction, lo_rsp, ao_CarrierPickupChangeRecord)
        Else
            lo_rsp._transactionSuccessful = True
        End If

        ' Raw request and response text are kept on both paths, as in the other Request methods.
        lo_rsp._requestXml = lo_Transaction.RequestBody.ToString
        lo_rsp._responseXml = lo_Transaction.XMLResponse.OuterXml
        Return lo_rsp
    End Function

    ' **** INQUIRY ****
    Friend Function RequestInquiry(ByVal ao_License As UspsLicense, ByVal ao_CarrierPickupInquiryRecord As CarrierPickupInquiryRecord, ByVal s_SystemInfo As LicenseValidator, ByVal ab_ForceTestServer As Boolean) As CarrierPickupInquiryResponse
        ' Same pipeline as RequestAvailability; an inquiry carries no package counts, so there is
        ' no package rule.
        Dim lo_rsp As CarrierPickupInquiryResponse = Nothing
        Dim lo_Transaction As New TransactionContext

        ' Same order as in RequestAvailability.
        s_SystemInfo.RevalidateLicense()

        'Validate input
        If Validate(ao_CarrierPickupInquiryRecord) Then
            ' Inquiry uses the address wording when Validate rejects the record.
            lo_Transaction.IsError = True
            lo_Transaction.TransactionErrorMessage = "INVALID ADDRESS RECORD DETECTED"
        Else
            If Not (ao_License.Validate(lo_Transaction.TransactionErrorMessage)) Then
                lo_Transaction.IsError = True
            Else
                'See if the DLL has been unlocked
                If Not (s_SystemInfo.IsDLLUnlocked) Then
                    lo_Transaction.IsError = True
                    lo_Transaction.TransactionErrorMessage = "DLL HAS NOT BEEN UNLOCKED"
                Else
                    ' Resolves to the inquiry overloads, which send the address block and
                    ' ConfirmationNumber only.
                    PopulateRequest(lo_Transaction, ao_CarrierPickupInquiryRecord, ao_License, ab_ForceTestServer)
                    ServiceUtilities.FetchUspsResponse(lo_Transaction)
                    PopulateTransactionMessage(lo_Transaction)
                    ExtractResponse(lo_Transaction, lo_rsp)
                End If
            End If
        End If

        If lo_Transaction.IsError Then
            ' On failure the inquiry response is produced from the record itself through
            ' ToInquiryResponse rather than from a new empty response.
            PopulateErrorResponse(lo_Transaction, lo_rsp, ao_CarrierPickupInquiryRecord)
        Else
            lo_rsp._transactionSuccessful = True
        End If

        ' Copied on success and failure alike, as in the other Request methods.
        lo_rsp._requestXml = lo_Transaction.RequestBody.ToString
        lo_rsp._responseXml = lo_Transaction.XMLResponse.OuterXml
        Return lo_rsp
    End Function
#End Region

#Region "Populate Request"
    ''' <summary>
    ''' Shared helper for every free-text value written into request XML. Nothing becomes an empty
    ''' string, so an optional field still yields an empty element such as
    ''' &lt;ZIP4&gt;&lt;/ZIP4&gt;. Any other value is turned into text with ToString and passed
    ''' through SecurityElement.Escape, which replaces &lt;, &gt;, &amp;, the double quote and the
    ''' single quote with XML entities.
    ''' </summary>
    Private Shared Function XmlText(ByVal ao_Value As Object) As String
        If ao_Value Is Nothing Then
            Return String.Empty
        End If
        ' Example: a company of A&B <Main> is written as A&amp;B &lt;Main&gt;, so user text cannot
        ' open or close an element in the request.
        Return System.Security.SecurityElement.Escape(ao_Value.ToString())
    End Function

    ' AVAILABILITY
    Private Sub PopulateRequest(ByVal ao_Transaction As TransactionContext, ByVal ao_CarrierPickupAvailabilityRecord As CarrierPickupAvailabilityRecord, ByVal ao_License As UspsLicense, ByRef ab_ForceTestServer As Boolean)
        ' Chooses the endpoint; the URL must be the first text in RequestBody because the XML is
        ' appended straight after it.
        If ab_ForceTestServer Then
            ao_Transaction.RequestBody.Append(CarrierPickupClient.gs_AVAIL_TEST)
        Else
            ao_Transaction.RequestBody.Append(CarrierPickupClient.gs_AVAIL_PROD)
        End If

        ' The request XML goes directly after a URL ending in "&XML=", so this text becomes
        ' the value of the XML query parameter. The user ID goes through XmlText, so a quote
        ' in it becomes &quot; and cannot end the USERID attribute early.
        ao_Transaction.RequestBody.Append("<CarrierPickupAvailabilityRequest USERID=" & Chr(34) & XmlText(ao_License.USPSUserID) & Chr(34) & ">" & vbCrLf)
        ' Address elements are written in the order FirmName, SuiteOrApt, Address2, Urbanization,
        ' City, State, ZIP5, ZIP4, and every request builder keeps this order for its address
        ' block. Each element is written even when its value is empty.
        ao_Transaction.RequestBody.Append("<FirmName>" & XmlText(ao_CarrierPickupAvailabilityRecord.Company) & "</FirmName>")
        ao_Transaction.RequestBody.Append("<SuiteOrApt>" & XmlText(ao_CarrierPickupAvailabilityRecord.SuiteOrApartment) & "</SuiteOrApt>")
        ' StreetAddress is sent as Address2; no Address1 element is written by any builder.
        ao_Transaction.RequestBody.Append("<Address2>" & XmlText(ao_CarrierPickupAvailabilityRecord.StreetAddress) & "</Address2>")

        ' Only used in PR
        ao_Transaction.RequestBody.Append("<Urbanization>" & XmlText(ao_CarrierPickupAvailabilityRecord.Urbanization) & "</Urbanization>")
        ao_Transaction.RequestBody.Append("<City>" & XmlText(ao_CarrierPickupAvailabilityRecord.City) & "</City>")
        ao_Transaction.RequestBody.Append("<State>" & XmlText(ao_CarrierPickupAvailabilityRecord.State) & "</State>")
        ' ZIP5 and ZIP4 are sent as separate elements and go through XmlText like the other text
        ' fields.
        ao_Transaction.RequestBody.Append("<ZIP5>" & XmlText(ao_CarrierPickupAvailabilityRecord.Zip5) & "</ZIP5>")
        ao_Transaction.RequestBody.Append("<ZIP4>" & XmlText(ao_CarrierPickupAvailabilityRecord.Zip4) & "</ZIP4>")

        ' The request is one string with a CRLF only after the opening tag; all other elements
        ' follow each other with no separator.
        ao_Transaction.RequestBody.Append("</CarrierPickupAvailabilityRequest>")
    End Sub


    ' SCHEDULE
    Private Sub PopulateRequest(ByVal ao_Transaction As TransactionContext, ByVal ao_CarrierPickupScheduleRecord As CarrierPickupScheduleRecord, ByVal ao_License As UspsLicense, ByRef ab_ForceTestServer As Boolean)
        ' Same endpoint choice as the availability builder, using the schedule pair.
        If ab_ForceTestServer Then
            ao_Transaction.RequestBody.Append(CarrierPickupClient.gs_SCHD_TEST)
        Else
            ao_Transaction.RequestBody.Append(CarrierPickupClient.gs_SCHD_PROD)
        End If

        ' Schedule adds FirstName and LastName before the address block and Phone and Extension
        ' after ZIP4.
        ao_Transaction.RequestBody.Append("<CarrierPickupScheduleRequest USERID=" & Chr(34) & XmlText(ao_License.USPSUserID) & Chr(34) & ">" & vbCrLf)
        ao_Transaction.RequestBody.Append("<FirstName>" & XmlText(ao_CarrierPickupScheduleRecord.FirstName) & "</FirstName>")
        ao_Transaction.RequestBody.Append("<LastName>" & XmlText(ao_CarrierPickupScheduleRecord.LastName) & "</LastName>")
        ao_Transaction.RequestBody.Append("<FirmName>" & XmlText(ao_CarrierPickupScheduleRecord.Company) & "</FirmName>")
        ao_Transaction.RequestBody.Append("<SuiteOrApt>" & XmlText(ao_CarrierPickupScheduleRecord.SuiteOrApartment) & "</SuiteOrApt>")
        ao_Transaction.RequestBody.Append("<Address2>" & XmlText(ao_CarrierPickupScheduleRecord.StreetAddress) & "</Address2>")

        ' Only used in PR
        ao_Transaction.RequestBody.Append("<Urbanization>" & XmlText(ao_CarrierPickupScheduleRecord.Urbanization) & "</Urbanization>")
        ao_Transaction.RequestBody.Append("<City>" & XmlText(ao_CarrierPickupScheduleRecord.City) & "</City>")
        ao_Transaction.RequestBody.Append("<State>" & XmlText(ao_CarrierPickupScheduleRecord.State) & "</State>")
        ao_Transaction.RequestBody.Append("<ZIP5>" & XmlText(ao_CarrierPickupScheduleRecord.Zip5) & "</ZIP5>")
        ao_Transaction.RequestBody.Append("<ZIP4>" & XmlText(ao_CarrierPickupScheduleRecord.Zip4) & "</ZIP4>")
        ' Phone and Extension are escaped text like the address fields.
        ao_Transaction.RequestBody.Append("<Phone>" & XmlText(ao_CarrierPickupScheduleRecord.PhoneNumber) & "</Phone>")
        ao_Transaction.RequestBody.Append("<Extension>" & XmlText(ao_CarrierPickupScheduleRecord.PhoneExtension) & "</Extension>")

        ' Package count elements.
        If ao_CarrierPickupScheduleRecord.PackageCountExpressMail <> 0 Then
            ' A Package block is written only for a non-zero count, so Express 2 and Priority 0
            ' sends a single Package block. Blocks always come in Express, International,
            ' OtherPackages, Priority order, and their counts are appended without XmlText.
            ao_Transaction.RequestBody.Append("<Package>")
            ao_Transaction.RequestBody.Append("<ServiceType>" & "ExpressMail" & "</ServiceType>")
            ao_Transaction.RequestBody.Append("<Count>" & ao_CarrierPickupScheduleRecord.PackageCountExpressMail & "</Count>")
            ao_Transaction.RequestBody.Append("</Package>")
        End If
        If ao_CarrierPickupScheduleRecord.PackageCountInternationalMail <> 0 Then
            ao_Transaction.RequestBody.Append("<Package>")
            ' The ServiceType text written here is matched on the way back in its upper-case form,
            ' INTERNATIONAL, by ExtractResponse.
            ao_Transaction.RequestBody.Append("<ServiceType>" & "International" & "</ServiceType>")
            ao_Transaction.RequestBody.Append("<Count>" & ao_CarrierPickupScheduleRecord.PackageCountInternationalMail & "</Count>")
            ao_Transaction.RequestBody.Append("</Package>")
        End If
        If ao_CarrierPickupScheduleRecord.PackageCountOtherPackages <> 0 Then
            ao_Transaction.RequestBody.Append("<Package>")
            ' OtherPackages is only sent when non-zero; on its own it does not satisfy the
            ' express-or-priority rule checked in RequestSchedule.
            ao_Transaction.RequestBody.Append("<ServiceType>" & "OtherPackages" & "</ServiceType>")
            ao_Transaction.RequestBody.Append("<Count>" & ao_CarrierPickupScheduleRecord.PackageCountOtherPackages & "</Count>")
            ao_Transaction.RequestBody.Append("</Package>")
        End If
        If ao_CarrierPickupScheduleRecord.PackageCountPriorityMail <> 0 Then
            ao_Transaction.RequestBody.Append("<Package>")
            ao_Transaction.RequestBody.Append("<ServiceType>" & "PriorityMail" & "</ServiceType>")
            ao_Transaction.RequestBody.Append("<Count>" & ao_CarrierPickupScheduleRecord.PackageCountPriorityMail & "</Count>")
            ao_Transaction.RequestBody.Append("</Package>")
        End If

        ' EstimatedWeight is written unconditionally, even when zero, and is appended without
        ' XmlText.
        ao_Transaction.RequestBody.Append("<EstimatedWeight>" & ao_CarrierPickupScheduleRecord.EstimatedWeight & "</EstimatedWeight>")
        ' Maps each PackageLocations value to its display text, for example KnockOnDoor_RingBell
        ' to Knock on Door/Ring Bell. A value not listed in these cases writes no PackageLocation
        ' element at all.
        Select Case ao_CarrierPickupScheduleRecord.PackageLocation
            Case USPSCarrierPickupService.PackageLocations.FrontDoor
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Front Door" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.BackDoor
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Back Door" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.SideDoor
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Side Door" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.KnockOnDoor_RingBell
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Knock on Door/Ring Bell" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.MailRoom
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Mail Room" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.Office
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Office" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.Reception
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Reception" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.In_Or_At_Mailbox
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "In/At Mailbox" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.Other
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Other" & "</PackageLocation>")
        End Select
        ' SpecialInstructions is free text and is escaped, so quotes or angle brackets in it stay
        ' inside the element.
        ao_Transaction.RequestBody.Append("<SpecialInstructions>" & XmlText(ao_CarrierPickupScheduleRecord.SpecialInstructions) & "</SpecialInstructions>")

        ao_Transaction.RequestBody.Append("</CarrierPickupScheduleRequest>")
    End Sub

    ' CANCEL
    Private Sub PopulateRequest(ByVal ao_Transaction As TransactionContext, ByVal ao_CarrierPickupCancelRecord As CarrierPickupCancelRecord, ByVal ao_License As UspsLicense, ByRef ab_ForceTestServer As Boolean)
        ' Endpoint choice for cancel, using the cancel pair.
        If ab_ForceTestServer Then
            ao_Transaction.RequestBody.Append(CarrierPickupClient.gs_CANCEL_TEST)
        Else
            ao_Transaction.RequestBody.Append(CarrierPickupClient.gs_CANCEL_PROD)
        End If

        ' Cancel sends no contact name, phone or package data: only the address block and the
        ' confirmation number.
        ao_Transaction.RequestBody.Append("<CarrierPickupCancelRequest USERID=" & Chr(34) & XmlText(ao_License.USPSUserID) & Chr(34) & ">" & vbCrLf)
        ao_Transaction.RequestBody.Append("<FirmName>" & XmlText(ao_CarrierPickupCancelRecord.Company) & "</FirmName>")
        ao_Transaction.RequestBody.Append("<SuiteOrApt>" & XmlText(ao_CarrierPickupCancelRecord.SuiteOrApartment) & "</SuiteOrApt>")
        ao_Transaction.RequestBody.Append("<Address2>" & XmlText(ao_CarrierPickupCancelRecord.StreetAddress) & "</Address2>")
        ' Only used in PR
        ao_Transaction.RequestBody.Append("<Urbanization>" & XmlText(ao_CarrierPickupCancelRecord.Urbanization) & "</Urbanization>")
        ao_Transaction.RequestBody.Append("<City>" & XmlText(ao_CarrierPickupCancelRecord.City) & "</City>")
        ao_Transaction.RequestBody.Append("<State>" & XmlText(ao_CarrierPickupCancelRecord.State) & "</State>")
        ao_Transaction.RequestBody.Append("<ZIP5>" & XmlText(ao_CarrierPickupCancelRecord.Zip5) & "</ZIP5>")
        ao_Transaction.RequestBody.Append("<ZIP4>" & XmlText(ao_CarrierPickupCancelRecord.Zip4) & "</ZIP4>")
        ' ConfirmationNumber is the last element, after ZIP4, and goes through XmlText like the
        ' address fields.
        ao_Transaction.RequestBody.Append("<ConfirmationNumber>" & XmlText(ao_CarrierPickupCancelRecord.ConfirmationNumber) & "</ConfirmationNumber>")
        ao_Transaction.RequestBody.Append("</CarrierPickupCancelRequest>")
    End Sub

    ' CHANGE
    Private Sub PopulateRequest(ByVal ao_Transaction As TransactionContext, ByVal ao_CarrierPickupChangeRecord As CarrierPickupChangeRecord, ByVal ao_License As UspsLicense, ByRef ab_ForceTestServer As Boolean)
        ' Endpoint choice for change, using the change pair.
        If ab_ForceTestServer Then
            ao_Transaction.RequestBody.Append(CarrierPickupClient.gs_CHANGE_TEST)
        Else
            ao_Transaction.RequestBody.Append(CarrierPickupClient.gs_CHANGE_PROD)
        End If

        ' The change body repeats the schedule body element for element and adds
        ' ConfirmationNumber at the end.
        ao_Transaction.RequestBody.Append("<CarrierPickupChangeRequest USERID=" & Chr(34) & XmlText(ao_License.USPSUserID) & Chr(34) & ">" & vbCrLf)
        ' Contact name comes before the address block, as in the schedule builder.
        ao_Transaction.RequestBody.Append("<FirstName>" & XmlText(ao_CarrierPickupChangeRecord.FirstName) & "</FirstName>")
        ao_Transaction.RequestBody.Append("<LastName>" & XmlText(ao_CarrierPickupChangeRecord.LastName) & "</LastName>")
        ao_Transaction.RequestBody.Append("<FirmName>" & XmlText(ao_CarrierPickupChangeRecord.Company) & "</FirmName>")
        ao_Transaction.RequestBody.Append("<SuiteOrApt>" & XmlText(ao_CarrierPickupChangeRecord.SuiteOrApartment) & "</SuiteOrApt>")
        ao_Transaction.RequestBody.Append("<Address2>" & XmlText(ao_CarrierPickupChangeRecord.StreetAddress) & "</Address2>")
        ' Only used in PR
        ao_Transaction.RequestBody.Append("<Urbanization>" & XmlText(ao_CarrierPickupChangeRecord.Urbanization) & "</Urbanization>")
        ao_Transaction.RequestBody.Append("<City>" & XmlText(ao_CarrierPickupChangeRecord.City) & "</City>")
        ao_Transaction.RequestBody.Append("<State>" & XmlText(ao_CarrierPickupChangeRecord.State) & "</State>")
        ao_Transaction.RequestBody.Append("<ZIP5>" & XmlText(ao_CarrierPickupChangeRecord.Zip5) & "</ZIP5>")
        ao_Transaction.RequestBody.Append("<ZIP4>" & XmlText(ao_CarrierPickupChangeRecord.Zip4) & "</ZIP4>")
        ao_Transaction.RequestBody.Append("<Phone>" & XmlText(ao_CarrierPickupChangeRecord.PhoneNumber) & "</Phone>")
        ao_Transaction.RequestBody.Append("<Extension>" & XmlText(ao_CarrierPickupChangeRecord.PhoneExtension) & "</Extension>")
        ' Package count elements.
        If ao_CarrierPickupChangeRecord.PackageCountExpressMail <> 0 Then
            ' Same package rule as the schedule builder: only non-zero counts produce a Package
            ' block, in Express, International, OtherPackages, Priority order.
            ao_Transaction.RequestBody.Append("<Package>")
            ao_Transaction.RequestBody.Append("<ServiceType>" & "ExpressMail" & "</ServiceType>")
            ao_Transaction.RequestBody.Append("<Count>" & ao_CarrierPickupChangeRecord.PackageCountExpressMail & "</Count>")
            ao_Transaction.RequestBody.Append("</Package>")
        End If
        If ao_CarrierPickupChangeRecord.PackageCountInternationalMail <> 0 Then
            ao_Transaction.RequestBody.Append("<Package>")
            ao_Transaction.RequestBody.Append("<ServiceType>" & "International" & "</ServiceType>")
            ao_Transaction.RequestBody.Append("<Count>" & ao_CarrierPickupChangeRecord.PackageCountInternationalMail & "</Count>")
            ao_Transaction.RequestBody.Append("</Package>")
        End If
        If ao_CarrierPickupChangeRecord.PackageCountOtherPackages <> 0 Then
            ao_Transaction.RequestBody.Append("<Package>")
            ao_Transaction.RequestBody.Append("<ServiceType>" & "OtherPackages" & "</ServiceType>")
            ao_Transaction.RequestBody.Append("<Count>" & ao_CarrierPickupChangeRecord.PackageCountOtherPackages & "</Count>")
            ao_Transaction.RequestBody.Append("</Package>")
        End If
        If ao_CarrierPickupChangeRecord.PackageCountPriorityMail <> 0 Then
            ao_Transaction.RequestBody.Append("<Package>")
            ao_Transaction.RequestBody.Append("<ServiceType>" & "PriorityMail" & "</ServiceType>")
            ao_Transaction.RequestBody.Append("<Count>" & ao_CarrierPickupChangeRecord.PackageCountPriorityMail & "</Count>")
            ao_Transaction.RequestBody.Append("</Package>")
        End If
        ' Weight is written even when zero, without escaping.
        ao_Transaction.RequestBody.Append("<EstimatedWeight>" & ao_CarrierPickupChangeRecord.EstimatedWeight & "</EstimatedWeight>")
        ' Same mapping as the schedule builder; an unlisted PackageLocations value leaves the
        ' element out.
        Select Case ao_CarrierPickupChangeRecord.PackageLocation
            Case USPSCarrierPickupService.PackageLocations.FrontDoor
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Front Door" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.BackDoor
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Back Door" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.SideDoor
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Side Door" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.KnockOnDoor_RingBell
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Knock on Door/Ring Bell" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.MailRoom
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Mail Room" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.Office
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Office" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.Reception
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Reception" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.In_Or_At_Mailbox
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "In/At Mailbox" & "</PackageLocation>")
            Case USPSCarrierPickupService.PackageLocations.Other
                ao_Transaction.RequestBody.Append("<PackageLocation>" & "Other" & "</PackageLocation>")
        End Select
        ao_Transaction.RequestBody.Append("<SpecialInstructions>" & XmlText(ao_CarrierPickupChangeRecord.SpecialInstructions) & "</SpecialInstructions>")
        ' ConfirmationNumber follows SpecialInstructions here; the change overload of Validate
        ' already passed it to ServiceUtilities.SanitizeInput before this point.
        ao_Transaction.RequestBody.Append("<ConfirmationNumber>" & XmlText(ao_CarrierPickupChangeRecord.ConfirmationNumber) & "</ConfirmationNumber>")
        ao_Transaction.RequestBody.Append("</CarrierPickupChangeRequest>")
    End Sub


    ' INQUIRY
    Private Sub PopulateRequest(ByVal ao_Transaction As TransactionContext, ByVal ao_CarrierPickupInquiryRecord As CarrierPickupInquiryRecord, ByVal ao_License As UspsLicense, ByRef ab_ForceTestServer As Boolean)
        ' Endpoint choice for inquiry, using the inquiry pair.
        If ab_ForceTestServer Then
            ao_Transaction.RequestBody.Append(CarrierPickupClient.gs_INQUIRY_TEST)
        Else
            ao_Transaction.RequestBody.Append(CarrierPickupClient.gs_INQUIRY_PROD)
        End If

        ao_Transaction.RequestBody.Append("<CarrierPickupInquiryRequest USERID=" & Chr(34) & XmlText(ao_License.USPSUserID) & Chr(34) & ">" & vbCrLf)

        ' Inquiry sends the address block and the confirmation number only.
        ao_Transaction.RequestBody.Append("<FirmName>" & XmlText(ao_CarrierPickupInquiryRecord.Company) & "</FirmName>")
        ao_Transaction.RequestBody.Append("<SuiteOrApt>" & XmlText(ao_CarrierPickupInquiryRecord.SuiteOrApartment) & "</SuiteOrApt>")
        ao_Transaction.RequestBody.Append("<Address2>" & XmlText(ao_CarrierPickupInquiryRecord.StreetAddress) & "</Address2>")
        ' Only used in PR
        ao_Transaction.RequestBody.Append("<Urbanization>" & XmlText(ao_CarrierPickupInquiryRecord.Urbanization) & "</Urbanization>")
        ao_Transaction.RequestBody.Append("<City>" & XmlText(ao_CarrierPickupInquiryRecord.City) & "</City>")
        ao_Transaction.RequestBody.Append("<State>" & XmlText(ao_CarrierPickupInquiryRecord.State) & "</State>")
        ao_Transaction.RequestBody.Append("<ZIP5>" & XmlText(ao_CarrierPickupInquiryRecord.Zip5) & "</ZIP5>")
        ao_Transaction.RequestBody.Append("<ZIP4>" & XmlText(ao_CarrierPickupInquiryRecord.Zip4) & "</ZIP4>")
        ' ConfirmationNumber is escaped and closes the element list, as in the cancel builder.
        ao_Transaction.RequestBody.Append("<ConfirmationNumber>" & XmlText(ao_CarrierPickupInquiryRecord.ConfirmationNumber) & "</ConfirmationNumber>")

        ao_Transaction.RequestBody.Append("</CarrierPickupInquiryRequest>")
    End Sub

#End Region

#Region "Validate Request"
    ''' <summary>
    ''' Returns True when the record must be rejected. A Nothing argument is replaced through ByRef
    ''' with a new record and reported as invalid; otherwise the record is normalized and the
    ''' IsEmpty result of its base address is returned. The availability overload normalizes only
    ''' BaseAddressRecord, while the other overloads call Normalize on the whole record.
    ''' </summary>
    Private Function Validate(ByRef ao_CarrierPickupAvailabilityRecord As CarrierPickupAvailabilityRecord) As Boolean
        Dim lb_Result As Boolean

        If IsNothing(ao_CarrierPickupAvailabilityRecord) Then
            ' The new record reaches the caller through ByRef, so the caller's error path can read
            ' BaseAddressRecord and Duplicate from it.
            ao_CarrierPickupAvailabilityRecord = New CarrierPickupAvailabilityRecord
            lb_Result = True
        Else
            ' Corrects case issues with all string fields in ao_CarrierPickupRecord
            ao_CarrierPickupAvailabilityRecord.BaseAddressRecord.Normalize()
            ' Only the base address decides validity; names, phone and counts are not checked
            ' here.
            lb_Result = ao_CarrierPickupAvailabilityRecord.BaseAddressRecord.IsEmpty
        End If

        Return lb_Result

    End Function

    ''' <summary>
    ''' Same shape as the availability overload, but Normalize is called on the whole schedule
    ''' record rather than on its base address only.
    ''' </summary>
    Private Function Validate(ByRef ao_CarrierPickupScheduleRecord As CarrierPickupScheduleRecord) As Boolean
        Dim lb_Result As Boolean

        If IsNothing(ao_CarrierPickupScheduleRecord) Then
            ao_CarrierPickupScheduleRecord = New CarrierPickupScheduleRecord
            lb_Result = True
        Else
            ' Corrects case issues with all string fields in ao_CarrierPickupRecord
            ao_CarrierPickupScheduleRecord.Normalize()
            ' Package counts are checked by RequestSchedule after this returns False, not here.
            lb_Result = ao_CarrierPickupScheduleRecord.BaseAddressRecord.IsEmpty
        End If

        Return lb_Result

    End Function

    ''' <summary>
    ''' Cancel validity rests on the base address only; the confirmation number is not tested for
    ''' being empty.
    ''' </summary>
    Private Function Validate(ByRef ao_CarrierPickupCancelRecord As CarrierPickupCancelRecord) As Boolean
        Dim lb_Result As Boolean

        If IsNothing(ao_CarrierPickupCancelRecord) Then
            ' Replaced through ByRef so PopulateErrorResponse can read BaseAddressRecord and
            ' ConfirmationNumber.
            ao_CarrierPickupCancelRecord = New CarrierPickupCancelRecord
            lb_Result = True
        Else
            ' Corrects case issues with all string fields in ao_CarrierPickupRecord
            ao_CarrierPickupCancelRecord.Normalize()
            lb_Result = ao_CarrierPickupCancelRecord.BaseAddressRecord.IsEmpty
        End If

        Return lb_Result

    End Function

    ''' <summary>
    ''' Same as the schedule overload plus one extra step on the confirmation number.
    ''' </summary>
    Private Function Validate(ByRef ao_CarrierPickupChangeRecord As CarrierPickupChangeRecord) As Boolean
        Dim lb_Result As Boolean

        If IsNothing(ao_CarrierPickupChangeRecord) Then
            ao_CarrierPickupChangeRecord = New CarrierPickupChangeRecord
            lb_Result = True
        Else
            ' Corrects case issues with all string fields in ao_CarrierPickupRecord
            ao_CarrierPickupChangeRecord.Normalize()
            ' Only the change overload passes ConfirmationNumber to
            ' ServiceUtilities.SanitizeInput; cancel and inquiry send theirs unchanged apart from
            ' XmlText.
            ServiceUtilities.SanitizeInput(ao_CarrierPickupChangeRecord.ConfirmationNumber)
            lb_Result = ao_CarrierPickupChangeRecord.BaseAddressRecord.IsEmpty
        End If

        Return lb_Result

    End Function

    ''' <summary>
    ''' Same shape as the other overloads; a Nothing inquiry record becomes a new one, which
    ''' ToInquiryResponse later turns into the error response.
    ''' </summary>
    Private Function Validate(ByRef ao_CarrierPickupInquiryRecord As CarrierPickupInquiryRecord) As Boolean
        Dim lb_Result As Boolean

        If IsNothing(ao_CarrierPickupInquiryRecord) Then
            ao_CarrierPickupInquiryRecord = New CarrierPickupInquiryRecord
            lb_Result = True
        Else
            ao_CarrierPickupInquiryRecord.Normalize()
            ' Validity depends only on the base address being non-empty.
            lb_Result = ao_CarrierPickupInquiryRecord.BaseAddressRecord.IsEmpty
        End If

        Return lb_Result

    End Function

#End Region

#End Region

#Region "Populate Transaction Message"
    ''' <summary>
    ''' Always allocates a new response, so any partly filled one is dropped, and copies the context
    ''' message into ErrorMessage. The echoed address comes from the input record, which Validate
    ''' has already normalized or, for a Nothing argument, replaced with a blank record.
    ''' </summary>
    Private Sub PopulateErrorResponse(ByVal ao_Transaction As TransactionContext, ByRef ao_response As CarrierPickupAvailabilityResponse, ByVal ao_CarrierPickupAvailabilityRecord As CarrierPickupAvailabilityRecord)
        ao_response = New CarrierPickupAvailabilityResponse
        ao_response.ErrorMessage = ao_Transaction.TransactionErrorMessage
        ' base address
        ao_response._addressRecord = ao_CarrierPickupAvailabilityRecord.BaseAddressRecord.Duplicate
    End Sub

    ''' <summary>
    ''' The schedule error response keeps the whole input record through its Duplicate, so the
    ''' caller sees the counts, weight and instructions that were sent.
    ''' </summary>
    Private Sub PopulateErrorResponse(ByVal ao_Transaction As TransactionContext, ByRef ao_response As CarrierPickupScheduleResponse, ByVal ao_CarrierPickupScheduleRecord As CarrierPickupScheduleRecord)
        ao_response = New CarrierPickupScheduleResponse
        ao_response._transactionErrorMessage = ao_Transaction.TransactionErrorMessage
        ' address
        ao_response._scheduleChange = ao_CarrierPickupScheduleRecord.Duplicate
    End Sub

    ''' <summary>
    ''' Cancel error responses echo the address through Duplicate and pass ConfirmationNumber across
    ''' as it stands.
    ''' </summary>
    Private Sub PopulateErrorResponse(ByVal ao_Transaction As TransactionContext, ByRef ao_response As CarrierPickupCancelResponse, ByVal ao_CarrierPickupCancelRecord As CarrierPickupCancelRecord)
        ao_response = New CarrierPickupCancelResponse
        ao_response.ErrorMessage = ao_Transaction.TransactionErrorMessage
        ' address
        ao_response.AddressRecord = ao_CarrierPickupCancelRecord.BaseAddressRecord.Duplicate
        ao_response.Confirmation = ao_CarrierPickupCancelRecord.ConfirmationNumber
    End Sub

    ''' <summary>
    ''' Change error responses keep the whole input record and its ConfirmationNumber, mirroring
    ''' what the change parser fills on success.
    ''' </summary>
    Private Sub PopulateErrorResponse(ByVal ao_Transaction As TransactionContext, ByRef ao_response As CarrierPickupChangeResponse, ByVal ao_CarrierPickupChangeRecord As CarrierPickupChangeRecord)
        ao_response = New CarrierPickupChangeResponse
        ao_response._transactionErrorMessage = ao_Transaction.TransactionErrorMessage
        ' address
        ao_response._scheduleChange = ao_CarrierPickupChangeRecord.Duplicate
        ao_response._confirmationNumber = ao_CarrierPickupChangeRecord.ConfirmationNumber
    End Sub

    ''' <summary>
    ''' The inquiry error response comes from ToInquiryResponse on the input record; only the error
    ''' message is added here.
    ''' </summary>
    Private Sub PopulateErrorResponse(ByVal ao_Transaction As TransactionContext, ByRef ao_response As CarrierPickupInquiryResponse, ByVal ao_CarrierPickupInquiryRecord As CarrierPickupInquiryRecord)
        ao_response = ao_CarrierPickupInquiryRecord.ToInquiryResponse
        ao_response._transactionErrorMessage = ao_Transaction.TransactionErrorMessage
    End Sub

    ' AVAILABILITY
    Private Sub ExtractResponse(ByVal ao_Transaction As TransactionContext, ByRef ao_response As CarrierPickupAvailabilityResponse)
        ' Does nothing when IsError is already set, leaving ao_response Nothing for the error
        ' path. Otherwise each field follows one pattern: SelectNodes(...).Count is tested first
        ' so a missing element leaves the default in place instead of dereferencing Nothing, then
        ' the first match from SelectSingleNode is trimmed and upper-cased. The // paths match the
        ' element at any depth in the reply.
        If Not ao_Transaction.IsError Then
            Try
                ' Allocated inside the Try so a failure anywhere below still reaches the Catch;
                ' the half-filled object is then replaced by PopulateErrorResponse.
                ao_response = New CarrierPickupAvailabilityResponse

                ' building address
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupAvailabilityResponse/FirmName").Count <> 0 Then
                    ' Trimmed and upper-cased: a FirmName of " Acme Inc " is stored as "ACME INC".
                    ' The echoed address therefore may differ in case from what was sent.
                    ao_response._addressRecord.Company = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupAvailabilityResponse/FirmName").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupAvailabilityResponse/SuiteOrApt").Count <> 0 Then
                    ao_response._addressRecord.SuiteOrApartment = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupAvailabilityResponse/SuiteOrApt").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupAvailabilityResponse/Address2").Count <> 0 Then
                    ' Address2 in the reply fills StreetAddress, matching how the request builder
                    ' sent it.
                    ao_response._addressRecord.StreetAddress = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupAvailabilityResponse/Address2").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupAvailabilityResponse/Urbanization").Count <> 0 Then
                    ao_response._addressRecord.Urbanization = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupAvailabilityResponse/Urbanization").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupAvailabilityResponse/City").Count <> 0 Then
                    ao_response._addressRecord.City = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupAvailabilityResponse/City").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupAvailabilityResponse/State").Count <> 0 Then
                    ao_response._addressRecord.State = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupAvailabilityResponse/State").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupAvailabilityResponse/ZIP5").Count <> 0 Then
                    ao_response._addressRecord.Zip5 = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupAvailabilityResponse/ZIP5").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupAvailabilityResponse/ZIP4").Count <> 0 Then
                    ao_response._addressRecord.Zip4 = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupAvailabilityResponse/ZIP4").InnerText.Trim.ToUpper
                End If

                ' After the echoed address come the pickup details: DayOfWeek, Date and
                ' CarrierRoute.
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupAvailabilityResponse/DayOfWeek").Count <> 0 Then
                    ao_response.DayOfWeek = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupAvailabilityResponse/DayOfWeek").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupAvailabilityResponse/Date").Count <> 0 Then
                    ' The date is kept as upper-cased text and is not parsed into a date value.
                    ao_response.Date = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupAvailabilityResponse/Date").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupAvailabilityResponse/CarrierRoute").Count <> 0 Then
                    ' The reply's CarrierRoute is stored under the name CarrierCode.
                    ao_response.CarrierCode = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupAvailabilityResponse/CarrierRoute").InnerText.Trim.ToUpper
                End If
            Catch ex As Exception
                ' Any exception while reading the reply becomes a transaction error with a fixed
                ' message; the exception text itself is not kept.
                ao_Transaction.IsError = True
                ao_Transaction.TransactionErrorMessage = "ERROR EXTRACTING RESPONSE FROM USPS"
            End Try

        End If
    End Sub

    ' SCHEDULE
    Private Sub ExtractResponse(ByVal ao_Transaction As TransactionContext, ByRef ao_response As CarrierPickupScheduleResponse)
        ' Same guard and read pattern as the availability parser; echoed contact and address go
        ' into _scheduleChange, the member PopulateErrorResponse fills from the input record.
        If Not ao_Transaction.IsError Then
            Try
                ao_response = New CarrierPickupScheduleResponse
                ' Names are trimmed and upper-cased like every other echoed text field.
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/FirstName").Count <> 0 Then
                    ao_response._scheduleChange.FirstName = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/FirstName").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/LastName").Count <> 0 Then
                    ao_response._scheduleChange.LastName = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/LastName").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/FirmName").Count <> 0 Then
                    ao_response._scheduleChange.Company = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/FirmName").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/SuiteOrApt").Count <> 0 Then
                    ao_response._scheduleChange.SuiteOrApartment = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/SuiteOrApt").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/Address2").Count <> 0 Then
                    ao_response._scheduleChange.StreetAddress = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/Address2").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/Urbanization").Count <> 0 Then
                    ao_response._scheduleChange.Urbanization = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/Urbanization").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/City").Count <> 0 Then
                    ao_response._scheduleChange.City = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/City").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/State").Count <> 0 Then
                    ao_response._scheduleChange.State = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/State").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/ZIP5").Count <> 0 Then
                    ao_response._scheduleChange.Zip5 = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/ZIP5").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/ZIP4").Count <> 0 Then
                    ao_response._scheduleChange.Zip4 = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/ZIP4").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/Phone").Count <> 0 Then
                    ao_response._scheduleChange.PhoneNumber = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/Phone").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/Extension").Count <> 0 Then
                    ao_response._scheduleChange.PhoneExtension = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/Extension").InnerText.Trim.ToUpper
                End If


                ' Each Package element sets one count chosen by its ServiceType. A type not listed
                ' is ignored, a repeated type keeps the last Count read, and a type absent from
                ' the reply keeps its default count.
                Dim lo_Package As XmlNodeList = ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/Package")
                Dim lo_ChildNode As XmlNode
                Dim ls_ServiceType As String
                For l As Integer = 0 To lo_Package.Count - 1
                    lo_ChildNode = lo_Package.Item(l)
                    ' A Package with no ServiceType child makes SelectSingleNode return Nothing,
                    ' and the resulting exception is handled by the Catch below as an extraction
                    ' error.
                    ls_ServiceType = lo_ChildNode.SelectSingleNode("./ServiceType").InnerText.Trim.ToUpper

                    ' The comparison runs on the upper-cased text, so PriorityMail, prioritymail
                    ' and " PRIORITYMAIL " all select the same branch.
                    If ls_ServiceType = "EXPRESSMAIL" Then
                        ' CType of a non-numeric Count such as "two" throws, which also ends up in
                        ' the Catch and fails the whole transaction.
                        ao_response._scheduleChange.PackageCountExpressMail = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    ElseIf ls_ServiceType = "INTERNATIONAL" Then
                        ao_response._scheduleChange.PackageCountInternationalMail = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    ElseIf ls_ServiceType = "OTHERPACKAGES" Then
                        ao_response._scheduleChange.PackageCountOtherPackages = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    ElseIf ls_ServiceType = "PRIORITYMAIL" Then
                        ao_response._scheduleChange.PackageCountPriorityMail = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    End If

                Next

                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/EstimatedWeight").Count <> 0 Then
                    ' EstimatedWeight is converted to Integer the same way; non-numeric text fails
                    ' the parse.
                    ao_response._scheduleChange.EstimatedWeight = CType(ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/EstimatedWeight").InnerText.Trim.ToUpper, Integer)
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/PackageLocation").Count <> 0 Then
                    ' PackageLocation is kept as upper-cased text, so Front Door becomes FRONT
                    ' DOOR; it is not mapped back to a PackageLocations value.
                    ao_response._packageLocation = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/PackageLocation").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/SpecialInstructions").Count <> 0 Then
                    ao_response._scheduleChange.SpecialInstructions = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/SpecialInstructions").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/ConfirmationNumber").Count <> 0 Then
                    ' The confirmation number is trimmed but not upper-cased, so its case stays as
                    ' returned.
                    ao_response._confirmationNumber = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/ConfirmationNumber").InnerText.Trim
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/DayOfWeek").Count <> 0 Then
                    ' Pickup day and date are upper-cased text, not parsed values.
                    ao_response._pickupDayOfWeek = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/DayOfWeek").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/Date").Count <> 0 Then
                    ao_response._pickupDate = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/Date").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupScheduleResponse/CarrierRoute").Count <> 0 Then
                    ' CarrierRoute is stored in _carrierCode, as availability stores it in
                    ' CarrierCode.
                    ao_response._carrierCode = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupScheduleResponse/CarrierRoute").InnerText.Trim.ToUpper
                End If
            Catch ex As Exception
                ' Parse failures share the fixed message used by every ExtractResponse overload.
                ao_Transaction.IsError = True
                ao_Transaction.TransactionErrorMessage = "ERROR EXTRACTING RESPONSE FROM USPS"
            End Try
        End If
    End Sub

    ' CANCEL
    Private Sub ExtractResponse(ByVal ao_Transaction As TransactionContext, ByRef ao_response As CarrierPickupCancelResponse)
        ' Cancel reads the echoed address, ConfirmationNumber and Status only, and writes them
        ' through AddressRecord, Confirmation and StatusCode.
        If Not ao_Transaction.IsError Then
            Try
                ao_response = New CarrierPickupCancelResponse
                ' Missing elements leave the defaults of the new response in place, thanks to the
                ' Count test before each read.
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupCancelResponse/FirmName").Count <> 0 Then
                    ao_response.AddressRecord.Company = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupCancelResponse/FirmName").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupCancelResponse/SuiteOrApt").Count <> 0 Then
                    ao_response.AddressRecord.SuiteOrApartment = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupCancelResponse/SuiteOrApt").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupCancelResponse/Address2").Count <> 0 Then
                    ao_response.AddressRecord.StreetAddress = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupCancelResponse/Address2").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupCancelResponse/Urbanization").Count <> 0 Then
                    ao_response.AddressRecord.Urbanization = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupCancelResponse/Urbanization").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupCancelResponse/City").Count <> 0 Then
                    ao_response.AddressRecord.City = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupCancelResponse/City").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupCancelResponse/State").Count <> 0 Then
                    ao_response.AddressRecord.State = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupCancelResponse/State").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupCancelResponse/ZIP5").Count <> 0 Then
                    ao_response.AddressRecord.Zip5 = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupCancelResponse/ZIP5").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupCancelResponse/ZIP4").Count <> 0 Then
                    ao_response.AddressRecord.Zip4 = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupCancelResponse/ZIP4").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupCancelResponse/ConfirmationNumber").Count <> 0 Then
                    ' Unlike the schedule, change and inquiry parsers, cancel upper-cases the
                    ' confirmation number.
                    ao_response.Confirmation = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupCancelResponse/ConfirmationNumber").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupCancelResponse/Status").Count <> 0 Then
                    ' Status is stored as upper-cased text in StatusCode; its values are not
                    ' interpreted here.
                    ao_response.StatusCode = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupCancelResponse/Status").InnerText.Trim.ToUpper
                End If
            Catch ex As Exception
                ' A failure while reading fails the transaction with the fixed extraction message.
                ao_Transaction.IsError = True
                ao_Transaction.TransactionErrorMessage = "ERROR EXTRACTING RESPONSE FROM USPS"
            End Try
        End If
    End Sub

    ' CHANGE
    Private Sub ExtractResponse(ByVal ao_Transaction As TransactionContext, ByRef ao_response As CarrierPickupChangeResponse)
        ' Same parsing as the schedule overload, except that Status is stored in _status and no
        ' CarrierRoute is read.
        If Not ao_Transaction.IsError Then
            Try
                ao_response = New CarrierPickupChangeResponse
                ' Echoed names and address are trimmed and upper-cased into _scheduleChange.
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/FirstName").Count <> 0 Then
                    ao_response._scheduleChange.FirstName = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/FirstName").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/LastName").Count <> 0 Then
                    ao_response._scheduleChange.LastName = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/LastName").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/FirmName").Count <> 0 Then
                    ao_response._scheduleChange.Company = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/FirmName").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/SuiteOrApt").Count <> 0 Then
                    ao_response._scheduleChange.SuiteOrApartment = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/SuiteOrApt").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/Address2").Count <> 0 Then
                    ao_response._scheduleChange.StreetAddress = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/Address2").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/Urbanization").Count <> 0 Then
                    ao_response._scheduleChange.Urbanization = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/Urbanization").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/City").Count <> 0 Then
                    ao_response._scheduleChange.City = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/City").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/State").Count <> 0 Then
                    ao_response._scheduleChange.State = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/State").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/ZIP5").Count <> 0 Then
                    ao_response._scheduleChange.Zip5 = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/ZIP5").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/ZIP4").Count <> 0 Then
                    ao_response._scheduleChange.Zip4 = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/ZIP4").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/Phone").Count <> 0 Then
                    ao_response._scheduleChange.PhoneNumber = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/Phone").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/Extension").Count <> 0 Then
                    ao_response._scheduleChange.PhoneExtension = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/Extension").InnerText.Trim.ToUpper
                End If

                ' Package handling matches the schedule parser: each ServiceType sets one count,
                ' unknown types are skipped and the last repeat wins.
                Dim lo_Package As XmlNodeList = ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/Package")
                Dim lo_ChildNode As XmlNode
                Dim ls_ServiceType As String
                For l As Integer = 0 To lo_Package.Count - 1
                    lo_ChildNode = lo_Package.Item(l)
                    ' A Package lacking ServiceType or a non-numeric Count throws and is handled
                    ' by the Catch as an extraction error.
                    ls_ServiceType = lo_ChildNode.SelectSingleNode("./ServiceType").InnerText.Trim.ToUpper

                    If ls_ServiceType = "EXPRESSMAIL" Then
                        ao_response._scheduleChange.PackageCountExpressMail = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    ElseIf ls_ServiceType = "INTERNATIONAL" Then
                        ao_response._scheduleChange.PackageCountInternationalMail = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    ElseIf ls_ServiceType = "OTHERPACKAGES" Then
                        ao_response._scheduleChange.PackageCountOtherPackages = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    ElseIf ls_ServiceType = "PRIORITYMAIL" Then
                        ao_response._scheduleChange.PackageCountPriorityMail = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    End If

                Next

                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/EstimatedWeight").Count <> 0 Then
                    ' Weight is converted with CType; non-numeric text fails the whole parse.
                    ao_response._scheduleChange.EstimatedWeight = CType(ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/EstimatedWeight").InnerText.Trim.ToUpper, Integer)
                End If

                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/PackageLocation").Count <> 0 Then
                    ' Kept as upper-cased text, not as a PackageLocations value.
                    ao_response._packageLocation = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/PackageLocation").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/SpecialInstructions").Count <> 0 Then
                    ao_response._scheduleChange.SpecialInstructions = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/SpecialInstructions").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/ConfirmationNumber").Count <> 0 Then
                    ' Trimmed only, so the returned case is kept.
                    ao_response._confirmationNumber = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/ConfirmationNumber").InnerText.Trim
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/DayOfWeek").Count <> 0 Then
                    ao_response._pickupDayOfWeek = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/DayOfWeek").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/Date").Count <> 0 Then
                    ao_response._pickupDate = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/Date").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupChangeResponse/Status").Count <> 0 Then
                    ' Status is read only by the change and cancel parsers.
                    ao_response._status = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupChangeResponse/Status").InnerText.Trim.ToUpper
                End If
            Catch ex As Exception
                ' Same fixed message as the other parsers.
                ao_Transaction.IsError = True
                ao_Transaction.TransactionErrorMessage = "ERROR EXTRACTING RESPONSE FROM USPS"
            End Try
        End If
    End Sub

    ' INQUIRY
    Private Sub ExtractResponse(ByVal ao_Transaction As TransactionContext, ByRef ao_response As CarrierPickupInquiryResponse)
        ' Same as the schedule parser without CarrierRoute and without Status.
        If Not ao_Transaction.IsError Then
            Try
                ao_response = New CarrierPickupInquiryResponse
                ' Echoed names and address land in _scheduleChange in upper case.
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/FirstName").Count <> 0 Then
                    ao_response._scheduleChange.FirstName = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/FirstName").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/LastName").Count <> 0 Then
                    ao_response._scheduleChange.LastName = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/LastName").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/FirmName").Count <> 0 Then
                    ao_response._scheduleChange.Company = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/FirmName").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/SuiteOrApt").Count <> 0 Then
                    ao_response._scheduleChange.SuiteOrApartment = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/SuiteOrApt").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/Address2").Count <> 0 Then
                    ao_response._scheduleChange.StreetAddress = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/Address2").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/Urbanization").Count <> 0 Then
                    ao_response._scheduleChange.Urbanization = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/Urbanization").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/City").Count <> 0 Then
                    ao_response._scheduleChange.City = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/City").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/State").Count <> 0 Then
                    ao_response._scheduleChange.State = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/State").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/ZIP5").Count <> 0 Then
                    ao_response._scheduleChange.Zip5 = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/ZIP5").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/ZIP4").Count <> 0 Then
                    ao_response._scheduleChange.Zip4 = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/ZIP4").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/Phone").Count <> 0 Then
                    ao_response._scheduleChange.PhoneNumber = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/Phone").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/Extension").Count <> 0 Then
                    ao_response._scheduleChange.PhoneExtension = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/Extension").InnerText.Trim.ToUpper
                End If


                ' Package counts are rebuilt from the reply exactly as in the schedule parser; a
                ' count missing from the reply keeps its default.
                Dim lo_Package As XmlNodeList = ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/Package")
                Dim lo_ChildNode As XmlNode
                Dim ls_ServiceType As String
                For l As Integer = 0 To lo_Package.Count - 1
                    lo_ChildNode = lo_Package.Item(l)
                    ' The ServiceType comparison uses the trimmed, upper-cased text; a missing
                    ' ServiceType child throws and is handled by the Catch.
                    ls_ServiceType = lo_ChildNode.SelectSingleNode("./ServiceType").InnerText.Trim.ToUpper

                    If ls_ServiceType = "EXPRESSMAIL" Then
                        ao_response._scheduleChange.PackageCountExpressMail = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    ElseIf ls_ServiceType = "INTERNATIONAL" Then
                        ao_response._scheduleChange.PackageCountInternationalMail = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    ElseIf ls_ServiceType = "OTHERPACKAGES" Then
                        ao_response._scheduleChange.PackageCountOtherPackages = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    ElseIf ls_ServiceType = "PRIORITYMAIL" Then
                        ao_response._scheduleChange.PackageCountPriorityMail = CType(lo_ChildNode.SelectSingleNode("./Count").InnerText.Trim.ToUpper, Integer)
                    End If

                Next

                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/EstimatedWeight").Count <> 0 Then
                    ' Non-numeric weight text throws and is handled by the Catch.
                    ao_response._scheduleChange.EstimatedWeight = CType(ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/EstimatedWeight").InnerText.Trim.ToUpper, Integer)
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/PackageLocation").Count <> 0 Then
                    ' PackageLocation stays as upper-cased text.
                    ao_response._packageLocation = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/PackageLocation").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/SpecialInstructions").Count <> 0 Then
                    ao_response._scheduleChange.SpecialInstructions = _
                      ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/SpecialInstructions").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/ConfirmationNumber").Count <> 0 Then
                    ' Trimmed only, so the case of the confirmation number is kept.
                    ao_response._confirmationNumber = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/ConfirmationNumber").InnerText.Trim
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/DayOfWeek").Count <> 0 Then
                    ao_response._pickupDayOfWeek = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/DayOfWeek").InnerText.Trim.ToUpper
                End If
                If ao_Transaction.XMLResponse.SelectNodes("//CarrierPickupInquiryResponse/Date").Count <> 0 Then
                    ' Date is stored as upper-cased text, not parsed.
                    ao_response._pickupDate = ao_Transaction.XMLResponse.SelectSingleNode("//CarrierPickupInquiryResponse/Date").InnerText.Trim.ToUpper
                End If

            Catch ex As Exception
                ' Any parse failure marks the transaction as failed with the fixed message.
                ao_Transaction.IsError = True
                ao_Transaction.TransactionErrorMessage = "ERROR EXTRACTING RESPONSE FROM USPS"
            End Try
        End If
    End Sub
#End Region

#Region "Errors"
    ''' <summary>
    ''' Runs between the fetch and ExtractResponse and does nothing if IsError is already set. If an
    ''' Error node sits directly under XMLResponse, the transaction is marked failed so
    ''' ExtractResponse skips it and the caller's error path builds the response.
    ''' </summary>
    Private Sub PopulateTransactionMessage(ByVal ao_Transaction As TransactionContext)
        If Not ao_Transaction.IsError Then
            ' The ./Error path is relative to XMLResponse, so it looks for an Error node directly
            ' under it rather than searching the whole reply as the // paths in ExtractResponse
            ' do.
            If ao_Transaction.XMLResponse.SelectNodes("./Error").Count <> 0 Then
                ao_Transaction.IsError = True
                ' An Error node without a Description still fails the transaction, with a fixed
                ' fallback message.
                If ao_Transaction.XMLResponse.SelectNodes("./Error/Description").Count = 0 Then
                    ao_Transaction.TransactionErrorMessage = "THERE WAS AN ERROR, BUT NO DESCRIPTION CAN BE FOUND"
                Else
                    ' The Description text is used exactly as returned, without the Trim and
                    ' ToUpper applied to extracted fields; a Description of Invalid ZIP becomes
                    ' the message Invalid ZIP.
                    ao_Transaction.TransactionErrorMessage = _
                      ao_Transaction.XMLResponse.SelectSingleNode("./Error/Description").InnerText
                End If
            End If
        End If
    End Sub
#End Region

End Class
