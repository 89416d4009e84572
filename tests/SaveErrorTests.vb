Imports Xunit

''' <summary>
''' Joins the shared Services fixture, so the hosts and the seeded rows are set up once for all test
''' classes.
''' </summary>
<Collection("Services")>
Public Class SaveErrorTests

    ''' <summary>
    ''' An empty body is what gives no object here: Mono's JavaScriptSerializer throws on a body
    ''' of null where .NET's gives Nothing.
    ''' </summary>
    <Theory>
    <InlineData("TimesheetService.svc/NewTimeSheetRecord")>
    <InlineData("TimesheetService.svc/SaveTimesheetDetails")>
    <InlineData("LanneTixService.svc/SaveLead")>
    <InlineData("Lordedor.svc/SaveClientContact?sUserID=9001&sOrganisationID=9001")>
    <InlineData("Lordedor.svc/UpdateClientJob?sUserID=9001&sOrganisationID=9001")>
    <InlineData("Lordedor.svc/SaveClientProductService?sUserID=9001&sOrganisationID=9001")>
    <InlineData("Lordedor.svc/SaveClientDevice?sUserID=9001&sOrganisationID=9001")>
    <InlineData("PritetoMaintenanceService.svc/SaveMaintenanceHeaderData?sUserID=9001&sOrganisationID=9001")>
    <InlineData("PritetoMaintenanceService.svc/SaveMaintenanceMastData?sUserID=9001&sOrganisationID=9001")>
    <InlineData("PritetoMaintenanceService.svc/SaveMaintenanceMastItem?sUserID=9001&sOrganisationID=9001")>
    Public Sub Saves_RejectABodyThatGivesNoObject(sPath As String)
        ' An empty body gives no object to save. Each of the ten saves listed answers
        ' WasSuccessful "0" with the deserializer's message instead of failing the HTTP call.
        Dim uResult = ServicesFixture.PostJson(sPath, "")
        Assert.Equal("0", uResult("WasSuccessful"))
        Assert.Equal("Unable to deserialize the JSON data.", uResult("Exception"))
    End Sub

End Class
