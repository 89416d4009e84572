Imports Xunit

<Collection("Services")>
Public Class LoginTests

    <Theory>
    <InlineData("GlobalServices")>
    <InlineData("TimesheetService")>
    <InlineData("PritetoMaintenanceService")>
    Public Sub ValidateLogin_AcceptsOnlyTheRightPasswordOfAKnownAddress(sService As String)
        ' Each of the three services runs the same checks and must give the same answers.
        Dim uOK = ServicesFixture.GetJson($"{sService}.svc/ValidateLogin?sEmailAddress=ann@example.com&sPassword=secret")
        Assert.Equal("OK", uOK("WasSuccessful"))
        Assert.Equal(9001, uOK("UserID"))
        Assert.Equal(9001, uOK("OrganisationID"))

        ' The password differs only in the case of its first letter, so the comparison must tell
        ' upper case from lower case.
        Dim uWrong = ServicesFixture.GetJson($"{sService}.svc/ValidateLogin?sEmailAddress=ann@example.com&sPassword=Secret")
        Assert.Equal("FAIL", uWrong("WasSuccessful"))
        Assert.Equal("Failed to authorize user", uWrong("StatusDescription"))

        Dim uUnknown = ServicesFixture.GetJson($"{sService}.svc/ValidateLogin?sEmailAddress=nobody@example.com&sPassword=secret")
        Assert.Equal("FAIL", uUnknown("WasSuccessful"))

        ' This address is longer than the others and must still log in, so the value that carries
        ' it must be wide enough for it.
        Dim uLongAddress = ServicesFixture.GetJson($"{sService}.svc/ValidateLogin?sEmailAddress=dan.archer.of.northfield@example.com&sPassword=secret")
        Assert.Equal("OK", uLongAddress("WasSuccessful"))
    End Sub

    <Theory>
    <InlineData("TimesheetService")>
    <InlineData("PritetoMaintenanceService")>
    Public Sub ValidateLogin_AcceptsAStored2yHash(sService As String)
        ' User 9002's stored password is a hash with the 2y prefix. Only these two services are
        ' checked against it.
        Dim uOK = ServicesFixture.GetJson($"{sService}.svc/ValidateLogin?sEmailAddress=bob@example.com&sPassword=secret")
        Assert.Equal("OK", uOK("WasSuccessful"))
        Assert.Equal(9002, uOK("UserID"))
    End Sub

End Class
