Imports System.IO
Imports System.ServiceModel
Imports System.ServiceModel.Web

''' <summary>
''' The floodlight maintenance survey.
''' </summary>
<ServiceContract()>
Public Interface IPritetoMaintenanceService

    ''' <summary>
    ''' It has the same signature and GET binding as ValidateLogin in IGlobalServices and
    ''' ITimesheetService; each is a separate operation at its own service address.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function ValidateLogin(sEmailAddress As String, sPassword As String) As LoginResult

    ''' <summary>
    ''' Bound from the query string, e.g. GetClients?sUserID=3&amp;sOrganisationID=1; the result is
    ''' a JSON array of Client objects with the keys ClientID and Company.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClients(sUserID As String, sOrganisationID As String) As List(Of Client)

    ''' <summary>
    ''' It returns ClientSites entries; sClientID is text here and reaches the implementation
    ''' unconverted.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClientSites(sUserID As String, sOrganisationID As String, sClientID As String) As List(Of ClientSites)

    ''' <summary>
    ''' Each type list here takes only the user and organisation and returns ComboLookup pairs of ID
    ''' and description.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetManufacturerTypes(sUserID As String, sOrganisationID As String) As List(Of ComboLookup)

    ''' <summary>
    ''' It takes sType as a string, so the manufacturer list depends on a type value the caller
    ''' supplies.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetManufacturer(sUserID As String, sOrganisationID As String, sType As String) As List(Of ComboLookup)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetLampTypes(sUserID As String, sOrganisationID As String) As List(Of ComboLookup)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetPitchTypes(sUserID As String, sOrganisationID As String) As List(Of ComboLookup)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetMastTypes(sUserID As String, sOrganisationID As String) As List(Of ComboLookup)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetEarthingTypes(sUserID As String, sOrganisationID As String) As List(Of ComboLookup)

    ''' <summary>
    ''' Jobs come back as ComboLookup pairs rather than full records, so each carries only an ID and
    ''' a description.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetJobsByClient(sUserID As String, sOrganisationID As String, sClientID As String) As List(Of ComboLookup)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetAssessmentTypes(sUserID As String, sOrganisationID As String) As List(Of ComboLookup)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetConditionCodeTypes(sUserID As String, sOrganisationID As String) As List(Of ComboLookup)

    ''' <summary>
    ''' All three Save calls share one pattern: the Stream is the entire raw POST body, so the user
    ''' and organisation must travel in the query string that this UriTemplate names.
    ''' </summary>
    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json, UriTemplate:="SaveMaintenanceHeaderData?sUserID={sUserID}&sOrganisationID={sOrganisationID}")>
    Function SaveMaintenanceHeaderData(JSONDataStream As Stream, sUserID As String, sOrganisationID As String) As SQLResult

    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json, UriTemplate:="SaveMaintenanceMastData?sUserID={sUserID}&sOrganisationID={sOrganisationID}")>
    Function SaveMaintenanceMastData(JSONDataStream As Stream, sUserID As String, sOrganisationID As String) As SQLResult

    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json, UriTemplate:="SaveMaintenanceMastItem?sUserID={sUserID}&sOrganisationID={sOrganisationID}")>
    Function SaveMaintenanceMastItem(JSONDataStream As Stream, sUserID As String, sOrganisationID As String) As SQLResult

    ''' <summary>
    ''' A single header still comes wrapped in a list, so the JSON response is an array.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function LoadMaintenanceHeaderRecord(sUserID As String, sOrganisationID As String, sJobID As String) As List(Of MaintenanceHeader)

    ''' <summary>
    ''' The Records call lists every mast of the job, while the Record call below narrows by
    ''' sMastID; both return List(Of MaintenanceMast).
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function LoadMaintenanceMastRecords(sUserID As String, sOrganisationID As String, sJobID As String) As List(Of MaintenanceMast)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function LoadMaintenanceMastRecord(sUserID As String, sOrganisationID As String, sJobID As String, sMastID As String) As List(Of MaintenanceMast)

    ''' <summary>
    ''' Items are scoped by job and mast together; LoadMaintenanceMastItemRecord adds sItemID to
    ''' pick one.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function LoadMaintenanceMastItemRecords(sUserID As String, sOrganisationID As String, sJobID As String, sMastID As String) As List(Of MaintenanceMastItem)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function LoadMaintenanceMastItemRecord(sUserID As String, sOrganisationID As String, sJobID As String, sMastID As String, sItemID As String) As List(Of MaintenanceMastItem)

    ''' <summary>
    ''' A POST with no body: the UriTemplate binds all four IDs from the query, e.g.
    ''' ReplicateMast?sUserID=3&amp;sOrganisationID=1&amp;sJobID=7&amp;sMastID=2.
    ''' </summary>
    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json, UriTemplate:="ReplicateMast?sUserID={sUserID}&sOrganisationID={sOrganisationID}&sJobID={sJobID}&sMastID={sMastID}")>
    Function ReplicateMast(sUserID As String, sOrganisationID As String, sJobID As String, sMastID As String) As SQLResult

    ''' <summary>
    ''' Bound like ReplicateMast, with the four IDs in the query and no body.
    ''' </summary>
    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json, UriTemplate:="RemoveMast?sUserID={sUserID}&sOrganisationID={sOrganisationID}&sJobID={sJobID}&sMastID={sMastID}")>
    Function RemoveMast(sUserID As String, sOrganisationID As String, sJobID As String, sMastID As String) As SQLResult

    ''' <summary>
    ''' The item's query key is sMastItemID, not the sItemID name that LoadMaintenanceMastItemRecord
    ''' uses, so callers must send that exact name.
    ''' </summary>
    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json, UriTemplate:="RemoveMastItem?sUserID={sUserID}&sOrganisationID={sOrganisationID}&sJobID={sJobID}&sMastID={sMastID}&sMastItemID={sMastItemID}")>
    Function RemoveMastItem(sUserID As String, sOrganisationID As String, sJobID As String, sMastID As String, sMastItemID As String) As SQLResult

End Interface
