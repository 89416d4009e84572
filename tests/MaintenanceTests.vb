Imports Xunit

''' <summary>
''' The survey is saved on job 9001 or 9002 of Ann's; each test loads what it saved.
''' </summary>
<Collection("Services")>
Public Class MaintenanceTests

    Private Const Service As String = "PritetoMaintenanceService.svc/"
    Private Const Ann As String = "sUserID=9001&sOrganisationID=9001"
    ''' <summary>
    ''' This is a template mast body. JOB, MAST and QUANTITY are replaced as plain text before
    ''' posting. The keys spell these words in mixed case, and the replacement matches case, so the
    ''' keys stay as they are.
    ''' </summary>
    Private Const Mast As String = "{""JobID"":JOB,""MastID"":MAST,""MastManufacturerID"":9001,""YearNo"":""1998"",""Height"":18,""EarthingTypeID"":9001,""Impedance"":0.4,""FloodlightManufacturerID"":9002,""FloodlightModelID"":7,""FloodlightQuantity"":QUANTITY,""Notes"":""Rust at base""}"

    ''' <summary>
    ''' Adds the user parameters after ? or &amp;, depending on whether the operation already has a
    ''' query. It fails the test unless the save answers "1", so every helper built on it checks
    ''' success.
    ''' </summary>
    Private Shared Function Post(sOperation As String, sBody As String) As Object
        Dim uResult = ServicesFixture.PostJson($"{Service}{sOperation}{If(sOperation.Contains("?"), "&", "?")}{Ann}", sBody)
        Assert.Equal("1", uResult("WasSuccessful"))
        Return uResult
    End Function

    Private Shared Function SaveMast(iJobID As Integer, iMastID As Integer, iQuantity As Integer) As Integer
        ' An iMastID of 0 adds a mast, and either way the mast's ID from ReturnValue is returned.
        Return Post("SaveMaintenanceMastData", Mast.Replace("JOB", iJobID).Replace("MAST", iMastID).Replace("QUANTITY", iQuantity))("ReturnValue")
    End Function

    Private Shared Function SaveItem(iMastID As Integer, iItemID As Integer, sComment As String) As Integer
        ' Every item goes on job 9001 with condition 9001 and image a.jpg. sComment is put into
        ' the JSON without escaping, so it must hold no double quote.
        Return Post("SaveMaintenanceMastItem", $"{{""JobID"":9001,""MastID"":{iMastID},""ItemID"":{iItemID},""Comment"":""{sComment}"",""ConditionCode"":9001,""ImageID"":""a.jpg""}}")("ReturnValue")
    End Function

    Private Shared Function Load(sOperation As String) As Object()
        ' Meant for operations that already carry a query, since the user parameters are joined
        ' with &.
        Return ServicesFixture.GetJson($"{Service}{sOperation}&{Ann}")
    End Function

    <Fact>
    Public Sub GetClients_ListsTheClientsOfTheUsersJobs()
        Dim uClients = ServicesFixture.GetJson($"{Service}GetClients?{Ann}")
        ' Only the clients of the user's jobs come back, two of them in ID order.
        Assert.Equal({"9001 Northfield Rovers", "9002 Southgate Athletic"}, DirectCast(uClients, Object()).Select(Function(c) $"{c("ClientID")} {c("Company")}"))
    End Sub

    <Fact>
    Public Sub GetClientSites_ListsTheClientsSitesButNoneForBMSPritetoLighting()
        Assert.Equal({"9001 Main ground", "9002 Training pitch"}, Load("GetClientSites?sClientID=9001").Select(Function(s) $"{s("ClientID")} {s("Name")}"))
        ' User 9003 of organisation 9002 gets an empty list for the same client, not an error.
        Assert.Empty(ServicesFixture.GetJson($"{Service}GetClientSites?sUserID=9003&sOrganisationID=9002&sClientID=9001"))
    End Sub

    ''' <summary>
    ''' Operations with no query of their own end in ?, so the &amp; that GetLookup's caller adds
    ''' still makes a valid query.
    ''' </summary>
    <Theory>
    <InlineData("GetManufacturerTypes?", "9002 Floodlight")>
    <InlineData("GetLampTypes?", "9001 Metal halide")>
    <InlineData("GetPitchTypes?", "9001 Football")>
    <InlineData("GetMastTypes?", "9001 Lattice")>
    <InlineData("GetEarthingTypes?", "9001 TN-C-S")>
    <InlineData("GetJobsByClient?sClientID=9002", "9002 Survey the floodlights")>
    <InlineData("GetAssessmentTypes?", "9001 Satisfactory")>
    <InlineData("GetConditionCodeTypes?", "9001 C1 Danger present")>
    Public Sub DropDownLists_HoldTheirEntries(sOperation As String, sExpected As String)
        Assert.Contains(sExpected, ServicesFixture.GetLookup($"{Service}{sOperation}&{Ann}"))
    End Sub

    <Fact>
    Public Sub GetManufacturer_ListsOnlyThatTypesManufacturers()
        ' With sType 9001 only one manufacturer is listed, so the list is filtered by type.
        Assert.Equal({"9001 Steel Masts"}, ServicesFixture.GetLookup($"{Service}GetManufacturer?sType=9001&{Ann}"))
    End Sub

    <Fact>
    Public Sub SaveMaintenanceHeaderData_IsReadBackByLoadMaintenanceHeaderRecord()
        ' CONDITION is replaced in this template. Two saves for job 9002 are followed by a single
        ' header row holding the second text, so a header save replaces the earlier one instead of
        ' adding a row.
        Dim sHeader = "{""JobID"":9002,""PitchTypeID"":9001,""EstimatedYearBuilt"":""1998"",""SummaryOfCondition"":""CONDITION"",""OverallAssessmentOfInstallation"":9001,""TravelTime"":1.5,""WorkTime"":4}"
        Post("SaveMaintenanceHeaderData", sHeader.Replace("CONDITION", "Poor"))
        Post("SaveMaintenanceHeaderData", sHeader.Replace("CONDITION", "Fair"))

        Dim uHeader = Assert.Single(Load("LoadMaintenanceHeaderRecord?sJobID=9002"))
        Assert.Equal("Fair", uHeader("SummaryOfCondition"))
        Assert.Equal("1998", uHeader("EstimatedYearBuilt"))
        ' TravelTime 1.5 comes back as a decimal.
        Assert.Equal(1.5D, uHeader("TravelTime"))
    End Sub

    <Fact>
    Public Sub SaveMaintenanceMastData_AddsThenChangesAMastThatBothMastLoadsRead()
        ' Saving with 0 adds a mast. Saving again with the returned ID changes that same mast and
        ' returns the same ID.
        Dim iMastID = SaveMast(9002, 0, 4)
        Assert.True(iMastID > 0)
        Assert.Equal(iMastID, SaveMast(9002, iMastID, 6))

        ' The list load and the single load must both show the change from 4 to 6 floodlights, and
        ' the fields that were kept.
        Dim uListed = Assert.Single(Load("LoadMaintenanceMastRecords?sJobID=9002"))
        Dim uSingle = Assert.Single(Load($"LoadMaintenanceMastRecord?sJobID=9002&sMastID={iMastID}"))
        For Each uMast In {uListed, uSingle}
            Assert.Equal(6, uMast("FloodlightQuantity"))
            Assert.Equal(9002, uMast("FloodlightManufacturerID"))
            Assert.Equal(7, uMast("FloodlightModelID"))
            Assert.Equal("Rust at base", uMast("Notes"))
        Next

        ' This mast is saved with only its job and mast IDs. Its missing Notes reads back as an
        ' empty string from both loads. Last() relies on the list giving the newest mast at the
        ' end.
        Dim iBareID As Integer = Post("SaveMaintenanceMastData", "{""JobID"":9002,""MastID"":0}")("ReturnValue")
        Assert.Equal("", Load("LoadMaintenanceMastRecords?sJobID=9002").Last()("Notes"))
        Assert.Equal("", Assert.Single(Load($"LoadMaintenanceMastRecord?sJobID=9002&sMastID={iBareID}"))("Notes"))
    End Sub

    <Fact>
    Public Sub SaveMaintenanceMastItem_AddsThenChangesAnItemThatBothItemLoadsRead()
        Dim iMastID = SaveMast(9001, 0, 2)
        Dim iItemID = SaveItem(iMastID, 0, "Bolts loose")
        Assert.True(iItemID > 0)
        ' Saving the item again under its own ID returns that ID and replaces the comment.
        Assert.Equal(iItemID, SaveItem(iMastID, iItemID, "Bolts rusty"))

        Dim uListed = Assert.Single(Load($"LoadMaintenanceMastItemRecords?sJobID=9001&sMastID={iMastID}"))
        Dim uSingle = Assert.Single(Load($"LoadMaintenanceMastItemRecord?sJobID=9001&sMastID={iMastID}&sItemID={iItemID}"))
        For Each uItem In {uListed, uSingle}
            Assert.Equal("Bolts rusty", uItem("Comment"))
            Assert.Equal("a.jpg", uItem("ImageID"))
        Next
    End Sub

    <Fact>
    Public Sub ReplicateMast_CopiesTheMastAsANewMastOfTheJob()
        Dim iMastID = SaveMast(9001, 0, 3)
        ' ReplicateMast takes an empty body. The copy gets a new ID but keeps the quantity of 3
        ' and the notes.
        Dim iCopyID As Integer = Post($"ReplicateMast?sJobID=9001&sMastID={iMastID}", "")("ReturnValue")
        Assert.NotEqual(iMastID, iCopyID)

        Dim uCopy = Assert.Single(Load($"LoadMaintenanceMastRecord?sJobID=9001&sMastID={iCopyID}"))
        Assert.Equal(3, uCopy("FloodlightQuantity"))
        Assert.Equal("Rust at base", uCopy("Notes"))
    End Sub

    <Fact>
    Public Sub RemoveMastItemAndRemoveMast_TakeThemOutOfTheLoads()
        Dim iMastID = SaveMast(9001, 0, 1)
        Dim iKeptID = SaveItem(iMastID, 0, "Kept")
        Dim iGoneID = SaveItem(iMastID, 0, "Gone")

        ' Removing one of the two items leaves only the other, compared by item ID.
        Post($"RemoveMastItem?sJobID=9001&sMastID={iMastID}&sMastItemID={iGoneID}", "")
        Assert.Equal({iKeptID}, Load($"LoadMaintenanceMastItemRecords?sJobID=9001&sMastID={iMastID}").Select(Function(i) CInt(i("ItemID"))))

        ' Removing the mast takes its remaining item with it, so both loads below are empty.
        Post($"RemoveMast?sJobID=9001&sMastID={iMastID}", "")
        Assert.Empty(Load($"LoadMaintenanceMastRecord?sJobID=9001&sMastID={iMastID}"))
        Assert.Empty(Load($"LoadMaintenanceMastItemRecords?sJobID=9001&sMastID={iMastID}"))
    End Sub

End Class
