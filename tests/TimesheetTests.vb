Imports System.Net
Imports WCFTimesheetWebService
Imports Xunit

<Collection("Services")>
Public Class TimesheetTests

    Private Const Ann As String = "sUserID=9001&sOrganisationID=9001"

    <Fact>
    Public Sub NewTimeSheetRecord_IsReadBackByGetTimesheetRecord()
        ' Date and time are sent as text. The time reads back with seconds added, so 09:30 becomes
        ' 09:30:00.
        Dim uSaved = ServicesFixture.PostJson("TimesheetService.svc/NewTimeSheetRecord",
            "{""UserID"":9001,""OrganisationID"":9001,""ActionDate"":""2026-12-14"",""ActionTime"":""09:30"",""Action"":""2"",""Latitude"":""51.5"",""Longitude"":""-0.125""}")
        Assert.Equal("1", uSaved("WasSuccessful"))

        ' Exactly one action is expected, so no other test may add an action for user 9001.
        Dim uActions As Object() = ServicesFixture.GetJson($"TimesheetService.svc/GetTimesheetRecord?{Ann}")
        Dim uAction = Assert.Single(uActions)
        Assert.Equal("2", uAction("Action"))
        Assert.Equal("09:30:00", uAction("ActionTime"))
        Assert.Equal("-0.125", uAction("Longitude"))
    End Sub

    <Fact>
    Public Sub GetTimesheetRecord_FailsForAUserOfNoKnownOrganisation()
        ' Organisation 9999 has no known database, so the call fails, and WebClient reports the
        ' error answer as a WebException.
        Assert.Throws(Of WebException)(Function() ServicesFixture.GetJson("TimesheetService.svc/GetTimesheetRecord?sUserID=9001&sOrganisationID=9999"))
    End Sub

    <Fact>
    Public Sub GetJobsByUser_ListsOnlyTheUsersJobs()
        Dim uJobs As Object() = ServicesFixture.GetJson($"TimesheetService.svc/GetJobsByUser?{Ann}")
        ' Only the user's two jobs come back, in ID order, and the first one carries its title.
        Assert.Equal({9001, 9002}, uJobs.Select(Function(j) CInt(j("JobID"))))
        Assert.Equal("Relamp the north stand", uJobs(0)("JobTitle"))
    End Sub

    <Fact>
    Public Sub SaveTimesheetDetails_IsReadBackByGetTimesheetDetailsForThatDayOnly()
        ' Two saves for the same job, user and date leave one entry holding the later hours, 7.5,
        ' not a sum and not two rows.
        Dim sTime = "{""JobID"":9001,""UserID"":9001,""OrganisationID"":9001,""DTDate"":""2026-12-15"",""TaskNo"":1,""HoursNormal"":""HOURS"",""Mileage"":40,""BriefNotes"":""Relamped"",""NumberOfPeople"":""2""}"
        Assert.Equal("1", ServicesFixture.PostJson("TimesheetService.svc/SaveTimesheetDetails", sTime.Replace("HOURS", "6"))("WasSuccessful"))
        Assert.Equal("1", ServicesFixture.PostJson("TimesheetService.svc/SaveTimesheetDetails", sTime.Replace("HOURS", "7.5"))("WasSuccessful"))

        Dim uEntry = Assert.Single(ServicesFixture.GetJson($"TimesheetService.svc/GetTimesheetDetails?{Ann}&sJobID=9001&sDate=2026-12-15"))
        Assert.Equal("7.5", uEntry("HoursNormal"))
        ' The saved date is read back split into year, week and day numbers: 2026, 51 and 2.
        Assert.Equal({2026, 51, 2}, {uEntry("YearNo"), uEntry("WeekNo"), uEntry("DayNo")})
        Assert.Equal("2", uEntry("NumberOfPeople"))
        Assert.Equal("Relamped", uEntry("BriefNotes"))
        ' The next day gives an empty list, so the read matches the exact date.
        Assert.Empty(ServicesFixture.GetJson($"TimesheetService.svc/GetTimesheetDetails?{Ann}&sJobID=9001&sDate=2026-12-16"))

        ' A save with no BriefNotes reads back as an empty string rather than null.
        ServicesFixture.PostJson("TimesheetService.svc/SaveTimesheetDetails", "{""JobID"":9001,""UserID"":9001,""OrganisationID"":9001,""DTDate"":""2026-12-17"",""TaskNo"":1}")
        Assert.Equal("", Assert.Single(ServicesFixture.GetJson($"TimesheetService.svc/GetTimesheetDetails?{Ann}&sJobID=9001&sDate=2026-12-17"))("BriefNotes"))
    End Sub

    <Fact>
    Public Sub GetDatabaseDetails_GivesTheOrganisationsDatabaseAndUser()
        Dim sDatabaseName = "", sDatabaseUser = ""
        ' This calls the service class directly, not over HTTP. Its two ByRef arguments come back
        ' filled with the database and user for user 9001 of organisation 9001.
        Call New TimesheetService().GetDatabaseDetails(sDatabaseName, sDatabaseUser, "9001", "9001")
        Assert.Equal("OrganisationDb", sDatabaseName)
        Assert.Equal("OrganisationUser", sDatabaseUser)
    End Sub

End Class
