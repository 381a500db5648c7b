' Stand-in for the USPS Web Tools Carrier Pickup API: the five Carrier Pickup calls, answered
' from pickups held in memory. It is not the USPS service; it exists so the library can run here.

''' <summary>
''' Answers one API call: takes the API name and the request XML and gives the reply document,
''' either the API's Response or an Error document with a Number and a Description.
''' </summary>
Public Class CarrierPickupApi

#Region "Declares"
    ''' <summary>
    ''' The elements a pickup keeps, in the order its replies give them.
    ''' </summary>
    Private Shared ReadOnly PickupElementNames As String() = {"FirstName", "LastName", "FirmName", "SuiteOrApt", "Address2", "Urbanization", "City", "State", "ZIP5", "ZIP4", "Phone", "Extension", "Package", "EstimatedWeight", "PackageLocation", "SpecialInstructions"}
    Private Shared ReadOnly AddressElementNames As String() = {"FirmName", "SuiteOrApt", "Address2", "Urbanization", "City", "State", "ZIP5", "ZIP4"}
    Private Shared ReadOnly ApiNames As String() = {"CarrierPickupAvailability", "CarrierPickupSchedule", "CarrierPickupChange", "CarrierPickupInquiry", "CarrierPickupCancel"}

    ''' <summary>
    ''' One scheduled pickup: the details last sent for it and the day it is picked up.
    ''' </summary>
    Private Class Pickup
        Public Details As List(Of XElement)
        Public Day As Date
        Public Cancelled As Boolean
    End Class

    Private m_UspsUserId As String
    Private m_Pickups As New Dictionary(Of String, Pickup)
    Private m_NextConfirmation As Integer = 123456789
    Private m_Lock As New Object
#End Region

    Public Sub New(ByVal UspsUserId As String)
        m_UspsUserId = UspsUserId
    End Sub

#Region "Calls"
    ''' <summary>
    ''' Checks the call in this order: API name, XML and its root, USERID, address, packages,
    ''' confirmation number, cancelled pickup. The first failure is the answer.
    ''' </summary>
    Public Function Answer(ByVal Api As String, ByVal RequestXml As String) As XElement
        If Not ApiNames.Contains(Api) Then Return ErrorReply(1, "API " & Api & " IS NOT SUPPORTED")
        Dim Request As XElement
        Try
            Request = XElement.Parse(RequestXml)
        Catch ex As Exception
            Return ErrorReply(2, "THE REQUEST XML IS NOT WELL FORMED")
        End Try
        If Request.Name.LocalName <> Api & "Request" Then Return ErrorReply(3, "THE REQUEST ROOT MUST BE " & Api & "Request")
        If CStr(Request.Attribute("USERID")) <> m_UspsUserId Then Return ErrorReply(4, "AUTHORIZATION FAILURE: USERID IS NOT VALID")
        If Text(Request, "Address2") = "" Then Return ErrorReply(5, "ADDRESS2 IS REQUIRED")
        If Text(Request, "ZIP5") = "" AndAlso (Text(Request, "City") = "" OrElse Text(Request, "State") = "") Then
            Return ErrorReply(6, "EITHER ZIP5 OR CITY AND STATE ARE REQUIRED")
        End If
        If (Api = "CarrierPickupSchedule" OrElse Api = "CarrierPickupChange") AndAlso Not HasExpressOrPriority(Request) Then
            Return ErrorReply(7, "AT LEAST ONE EXPRESSMAIL OR PRIORITYMAIL PACKAGE IS REQUIRED")
        End If

        SyncLock m_Lock
            If Api = "CarrierPickupAvailability" Then Return Availability(Request)
            If Api = "CarrierPickupSchedule" Then Return Schedule(Request)

            Dim Confirmation As String = Text(Request, "ConfirmationNumber")
            Dim Stored As Pickup = Nothing
            If Not m_Pickups.TryGetValue(Confirmation, Stored) Then
                Return ErrorReply(8, "CONFIRMATION NUMBER " & Confirmation & " WAS NOT FOUND")
            End If
            If Api = "CarrierPickupInquiry" Then
                Return Reply(Api, Stored.Details, <ConfirmationNumber><%= Confirmation %></ConfirmationNumber>, PickupDay(Stored.Day))
            End If
            If Stored.Cancelled Then Return ErrorReply(9, "PICKUP " & Confirmation & " HAS BEEN CANCELLED")

            If Api = "CarrierPickupChange" Then
                Stored.Details = PickupDetails(Request)
                Return Reply(Api, Stored.Details, <ConfirmationNumber><%= Confirmation %></ConfirmationNumber>, PickupDay(Stored.Day), <Status>Pickup changed</Status>)
            End If
            Stored.Cancelled = True
            Dim Address As List(Of XElement) = Stored.Details.FindAll(Function(Element) AddressElementNames.Contains(Element.Name.LocalName))
            Return Reply(Api, Address, <ConfirmationNumber><%= Confirmation %></ConfirmationNumber>, <Status>Pickup cancelled</Status>)
        End SyncLock
    End Function

    Private Function Availability(ByVal Request As XElement) As XElement
        Return Reply("CarrierPickupAvailability", Elements(Request, AddressElementNames), PickupDay(NextPickupDay()), <CarrierRoute><%= CarrierRoute(Text(Request, "Address2")) %></CarrierRoute>)
    End Function

    ''' <summary>
    ''' Stores the pickup under the next confirmation number: WTC123456789 for the first one.
    ''' </summary>
    Private Function Schedule(ByVal Request As XElement) As XElement
        Dim NewPickup As New Pickup With {.Details = PickupDetails(Request), .Day = NextPickupDay()}
        Dim Confirmation As String = "WTC" & m_NextConfirmation.ToString("000000000", CultureInfo.InvariantCulture)
        m_NextConfirmation += 1
        m_Pickups.Add(Confirmation, NewPickup)
        Return Reply("CarrierPickupSchedule", NewPickup.Details, <ConfirmationNumber><%= Confirmation %></ConfirmationNumber>, PickupDay(NewPickup.Day), <CarrierRoute><%= CarrierRoute(Text(Request, "Address2")) %></CarrierRoute>)
    End Function
#End Region

#Region "Rules"
    ''' <summary>
    ''' The first day after today that is Monday to Saturday.
    ''' </summary>
    Private Shared Function NextPickupDay() As Date
        Dim Day As Date = Date.Today.AddDays(1)
        If Day.DayOfWeek = System.DayOfWeek.Sunday Then Day = Day.AddDays(1)
        Return Day
    End Function

    ''' <summary>
    ''' The DayOfWeek and Date (MM/dd/yyyy) elements of a pickup day.
    ''' </summary>
    Private Shared Function PickupDay(ByVal Day As Date) As XElement()
        Return {<DayOfWeek><%= Day.DayOfWeek.ToString() %></DayOfWeek>, <Date><%= Day.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) %></Date>}
    End Function

    ''' <summary>
    ''' R for a rural-route street address, H for a highway-contract one, else C.
    ''' </summary>
    Private Shared Function CarrierRoute(ByVal Address2 As String) As String
        Dim Street As String = Address2.ToUpperInvariant()
        If Street.StartsWith("RR") OrElse Street.StartsWith("RURAL ROUTE") Then Return "R"
        If Street.StartsWith("HC") OrElse Street.StartsWith("HIGHWAY CONTRACT") Then Return "H"
        Return "C"
    End Function

    Private Shared Function HasExpressOrPriority(ByVal Request As XElement) As Boolean
        For Each Package As XElement In Request.Elements("Package")
            Dim ServiceType As String = Text(Package, "ServiceType")
            If (ServiceType = "ExpressMail" OrElse ServiceType = "PriorityMail") AndAlso Val(Text(Package, "Count")) > 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The pickup's own elements of the request, leaving out any Package with no count.
    ''' </summary>
    Private Shared Function PickupDetails(ByVal Request As XElement) As List(Of XElement)
        Return Elements(Request, PickupElementNames).FindAll(Function(Element) Element.Name.LocalName <> "Package" OrElse Val(Text(Element, "Count")) > 0)
    End Function
#End Region

#Region "XML"
    Private Shared Function Text(ByVal Parent As XElement, ByVal Name As String) As String
        Dim Child As XElement = Parent.Element(Name)
        If IsNothing(Child) Then Return ""
        Return Child.Value.Trim()
    End Function

    ''' <summary>
    ''' Copies of the named children, in the order of Names.
    ''' </summary>
    Private Shared Function Elements(ByVal Parent As XElement, ByVal Names As String()) As List(Of XElement)
        Dim Result As New List(Of XElement)
        For Each Name As String In Names
            For Each Child As XElement In Parent.Elements(Name)
                Result.Add(New XElement(Child))
            Next
        Next
        Return Result
    End Function

    Private Shared Function Reply(ByVal Api As String, ByVal Details As List(Of XElement), ByVal ParamArray Extra As Object()) As XElement
        Return New XElement(Api & "Response", Details, Extra)
    End Function

    Private Shared Function ErrorReply(ByVal Number As Integer, ByVal Description As String) As XElement
        Return <Error><Number><%= Number %></Number><Description><%= Description %></Description></Error>
    End Function
#End Region

End Class
