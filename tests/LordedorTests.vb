Imports System.Net
Imports WCFTimesheetWebService
Imports Xunit

''' <summary>
''' The lists read client 9001's seeded rows; the saves add to client 9002.
''' </summary>
<Collection("Services")>
Public Class LordedorTests

    ''' <summary>
    ''' This query string names user 9001 of organisation 9001. The calls append it, after ? or
    ''' &amp; depending on whether the operation already has a query.
    ''' </summary>
    Private Const Ann As String = "sUserID=9001&sOrganisationID=9001"

    <Fact>
    Public Sub GetClient_FindsTheClientsWhoseNameHoldsTheSearchText()
        ' The search text "gate" matches inside the company name, so exactly one client comes
        ' back. Its empty third address line is given as an empty string, not as null.
        Dim uClient = Assert.Single(ServicesFixture.GetJson($"Lordedor.svc/GetClient?{Ann}&sSearchString=gate"))
        Assert.Equal(9002, uClient("iClientID"))
        Assert.Equal("Southgate Athletic", uClient("sCompanyName"))
        Assert.Equal("", uClient("sAddress3"))
        Assert.Equal("York", uClient("sTown"))
    End Sub

    ''' <summary>
    ''' Each operation brings its own query, so the user parameters follow with &amp;. The expected
    ''' text is every row, as "ID value", joined by | in the order the service gives them.
    ''' </summary>
    <Theory>
    <InlineData("GetClientContactList?sClientID=9001", "9001 Jo Bloggs")>
    <InlineData("GetClientJobList?sClientID=9001", "9001 Relamp the north stand|9003 Replace a mast")>
    <InlineData("GetClientJobListByStatus?sStatusID=9002", "9002 Survey the floodlights")>
    <InlineData("GetClientProductServiceList?sClientID=9001", "9001 Broadband")>
    <InlineData("GetClientDeviceList?sClientID=9001", "9001 Office router")>
    Public Sub ClientLists_GiveTheIDAndValueOfEachRow(sOperation As String, sExpected As String)
        Assert.Equal(sExpected, String.Join("|", ServicesFixture.GetLookup($"Lordedor.svc/{sOperation}&{Ann}")))
    End Sub

    ''' <summary>
    ''' These lists may hold other entries, so the test only checks that the expected one is there.
    ''' The operations take no query of their own, so the user parameters follow ?.
    ''' </summary>
    <Theory>
    <InlineData("GetClientJobStatusList", "9001 Open")>
    <InlineData("GetDeviceTypeList", "9002 Camera")>
    Public Sub TypeLists_HoldTheirEntries(sOperation As String, sExpected As String)
        Assert.Contains(sExpected, ServicesFixture.GetLookup($"Lordedor.svc/{sOperation}?{Ann}"))
    End Sub

    <Fact>
    Public Sub SaveClientContact_AddsThenChangesAContactThatGetClientContactReads()
        ' ContactID 0 asks for a new contact, and the new ID comes back in ReturnValue as a
        ' number.
        Dim uAdded = ServicesFixture.PostJson($"Lordedor.svc/SaveClientContact?{Ann}",
            "{""ClientID"":9002,""ContactID"":0,""Title"":""Mr"",""Forename"":""Al"",""Surname"":""Smith"",""Position"":""Groundsman"",""EmailAddress"":""al@example.com""}")
        Assert.Equal("1", uAdded("WasSuccessful"))
        Dim iContactID As Integer = uAdded("ReturnValue")
        Assert.True(iContactID > 0)

        ' The second save sends no EmailAddress. The read below shows the address as empty, so a
        ' save replaces every field instead of merging with the stored contact.
        Dim uChanged = ServicesFixture.PostJson($"Lordedor.svc/SaveClientContact?{Ann}",
            $"{{""ClientID"":9002,""ContactID"":{iContactID},""Title"":""Dr"",""Forename"":""Al"",""Surname"":""Smith"",""MobileNo"":""07700 900000""}}")
        Assert.Equal(iContactID, uChanged("ReturnValue"))

        Dim uContact = Assert.Single(ServicesFixture.GetJson($"Lordedor.svc/GetClientContact?{Ann}&sClientID=9002&sContactID={iContactID}"))
        Assert.Equal("Dr", uContact("sTitle"))
        Assert.Equal("07700 900000", uContact("sMobileNo"))
        Assert.Equal("", uContact("sEmailAddress"))
    End Sub

    <Fact>
    Public Sub SaveClientContact_AnswersTheMessageOfAFailedSave()
        ' A title too long for its field makes the save answer WasSuccessful "0" with a message
        ' that names Title, instead of failing the HTTP call.
        Dim uRefused = ServicesFixture.PostJson($"Lordedor.svc/SaveClientContact?{Ann}",
            "{""ClientID"":9002,""ContactID"":0,""Title"":""Right Honourable Lord Mayor""}")
        Assert.Equal("0", uRefused("WasSuccessful"))
        Assert.Contains("Title", CStr(uRefused("Exception")))

        ' An organisation ID beyond the range of Integer fails when it is converted, and the save
        ' passes back a message about overflow.
        Dim uNoLookup = ServicesFixture.PostJson("Lordedor.svc/SaveClientContact?sUserID=9001&sOrganisationID=99999999999", "{""ClientID"":9002,""ContactID"":0}")
        Assert.Equal("0", uNoLookup("WasSuccessful"))
        Assert.Contains("overflow", CStr(uNoLookup("Exception")))
    End Sub

    <Theory>
    <InlineData("GetClient?sSearchString=gate")>
    <InlineData("GetClientContact?sClientID=9001&sContactID=9001")>
    <InlineData("GetClientJob?sJobID=9001")>
    <InlineData("GetClientDevice?sClientID=9001&sDeviceID=9001")>
    Public Sub ClientReads_FailWhenTheOrganisationsDatabaseCannotBeReached(sOperation As String)
        ' User 9003 of organisation 9002 leads to a database that can't be opened. Each read then
        ' fails, and WebClient reports the error answer as a WebException.
        Assert.Throws(Of WebException)(Function() ServicesFixture.GetJson($"Lordedor.svc/{sOperation}&sUserID=9003&sOrganisationID=9002"))
    End Sub

    <Fact>
    Public Sub GetClient_AnswersEachOfManyCallsAtTheSameTime()
        ' Twenty tasks each make their own Lordedor and call GetClient directly, without HTTP. Any
        ' state shared between instances would show up as a wrong or missing client in some
        ' result.
        Dim uCalls = Enumerable.Range(0, 20).Select(Function(i) Task.Run(Function() New Lordedor().GetClient("9001", "9001", "gate"))).ToArray()
        Assert.All(uCalls, Sub(uCall) Assert.Equal("Southgate Athletic", Assert.Single(uCall.Result).CompanyName))
    End Sub

    <Fact>
    Public Sub GetClientJob_GivesTheJobWithItsStatusEngineerAndValue()
        Dim uJob = Assert.Single(ServicesFixture.GetJson($"Lordedor.svc/GetClientJob?{Ann}&sJobID=9001"))
        Assert.Equal("Relamp the north stand", uJob("sJobTitle"))
        Assert.Equal("Six masts", uJob("sDescription"))
        Assert.Equal("Open", uJob("sStatusDescription"))
        Assert.Equal("Ann Archer", uJob("sEngineerName"))
        ' The value comes back as the decimal 1250.5, so the fraction is kept.
        Assert.Equal(1250.5D, uJob("dValue"))
    End Sub

    <Fact>
    Public Sub UpdateClientJob_ChangesTheDescriptionAndStatus()
        ' StatusID 9002 is read back below as the description Closed, and the changed job's ID
        ' comes back in ReturnValue.
        Dim uUpdated = ServicesFixture.PostJson($"Lordedor.svc/UpdateClientJob?{Ann}", "{""JobID"":9003,""Description"":""Mast replaced"",""StatusID"":9002}")
        Assert.Equal(9003, uUpdated("ReturnValue"))

        Dim uJob = Assert.Single(ServicesFixture.GetJson($"Lordedor.svc/GetClientJob?{Ann}&sJobID=9003"))
        Assert.Equal("Mast replaced", uJob("sDescription"))
        Assert.Equal("Closed", uJob("sStatusDescription"))
    End Sub

    <Fact>
    Public Sub SaveClientProductService_AddsThenChangesOneThatGetClientProductServiceReads()
        Dim uAdded = ServicesFixture.PostJson($"Lordedor.svc/SaveClientProductService?{Ann}",
            "{""ClientID"":9002,""ProductServiceID"":0,""Description"":""Phone line"",""AccountRef"":""AC-1""}")
        ' ProductServiceID 0 adds a new one. The returned ID is then used both to change it and to
        ' read it.
        Dim iID As Integer = uAdded("ReturnValue")
        Assert.True(iID > 0)
        ServicesFixture.PostJson($"Lordedor.svc/SaveClientProductService?{Ann}",
            $"{{""ClientID"":9002,""ProductServiceID"":{iID},""Description"":""Phone line"",""AccountRef"":""AC-2"",""Notes"":""Moved""}}")

        ' The read takes sServiceProductID, with the two words in the opposite order from the
        ' save's ProductServiceID.
        Dim uService = Assert.Single(ServicesFixture.GetJson($"Lordedor.svc/GetClientProductService?{Ann}&sClientID=9002&sServiceProductID={iID}"))
        Assert.Equal("AC-2", uService("sAccountRef"))
        Assert.Equal("Moved", uService("sNotes"))
    End Sub

    <Fact>
    Public Sub SaveClientDevice_AddsThenChangesOneThatGetClientDeviceReads()
        Dim uAdded = ServicesFixture.PostJson($"Lordedor.svc/SaveClientDevice?{Ann}",
            "{""ClientID"":9002,""DeviceID"":0,""DeviceTypeID"":9001,""Description"":""Gate camera""}")
        Dim iID As Integer = uAdded("ReturnValue")
        Assert.True(iID > 0)
        ' The change moves the type from 9001 to 9002 and adds a user name, and the read below
        ' shows both.
        ServicesFixture.PostJson($"Lordedor.svc/SaveClientDevice?{Ann}",
            $"{{""ClientID"":9002,""DeviceID"":{iID},""DeviceTypeID"":9002,""Description"":""Gate camera"",""UserName"":""admin""}}")

        Dim uDevice = Assert.Single(ServicesFixture.GetJson($"Lordedor.svc/GetClientDevice?{Ann}&sClientID=9002&sDeviceID={iID}"))
        Assert.Equal("Camera", uDevice("sDeviceTypeDescription"))
        Assert.Equal("admin", uDevice("sUserName"))
    End Sub

End Class
