Imports Xunit

<Collection("Services")>
Public Class LeadTests

    <Fact>
    Public Sub SaveLead_StoresTheJoinedNameAndAddressAndTheLeadingNumberOfTheValuation()
        ' A fresh address on each run lets the query below find only this lead, even though the
        ' tests share one database.
        Dim sEmail = Guid.NewGuid().ToString("N").Substring(0, 20) & "@example.com"
        Dim uSaved = ServicesFixture.PostJson("LanneTixService.svc/SaveLead",
            "{""fname"":""Ann"",""lname"":""Lee"",""email"":""" & sEmail & """,""address1"":""1 High St"",""address2"":"""",""city"":""Leeds"",""pcode"":""LS1 1AA"",""tel"":""0113 000000"",""valuation"":""250,000"",""service"":""Homebuyer"",""comments"":""After 5""}")
        Assert.Equal("1", uSaved("WasSuccessful"))

        Dim uLead = ServicesFixture.QueryRow("LeadsDb", "LeadsUser", $"SELECT * FROM Leads WHERE EmailAddress = '{sEmail}'")
        Assert.Equal("Ann Lee", uLead("Name"))
        ' The empty address2 still gets its separator, which is why two commas come one after the
        ' other.
        Assert.Equal("1 High St, , Leeds", uLead("Address"))
        ' A valuation sent as "250,000" is stored as 250, so only the number before the comma is
        ' kept.
        Assert.Equal(250, uLead("PropertyValue"))
        Assert.Equal("Homebuyer", uLead("SurveyType"))
    End Sub

End Class
