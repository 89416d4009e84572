Imports System.IO
Imports System.ServiceModel
Imports System.ServiceModel.Web

''' <summary>
''' The Worx24 API: clients, contacts, jobs, product services and devices.
''' </summary>
<ServiceContract()>
Public Interface ILordedor

    ''' <summary>
    ''' With no UriTemplate, WebGet binds each parameter from the query string by its own name, e.g.
    ''' GetClient?sUserID=5&amp;sOrganisationID=2&amp;sSearchString=ab; a parameter left out arrives
    ''' as Nothing.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClient(sUserID As String, sOrganisationID As String, sSearchString As String) As List(Of Worx24Client)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClientContactList(sUserID As String, sOrganisationID As String, sClientID As String) As List(Of ComboLookup)

    ''' <summary>
    ''' It returns a list even for one contact, so the JSON is an array that callers index rather
    ''' than a bare object.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClientContact(sUserID As String, sOrganisationID As String, sClientID As String, sContactID As String) As List(Of Worx24ClientContact)

    ''' <summary>
    ''' A Stream parameter must take the whole body, so the IDs that go with it have to come from
    ''' the query string through this UriTemplate; parsing the JSON in the stream is left to the
    ''' implementation.
    ''' </summary>
    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json, UriTemplate:="SaveClientContact?sUserID={sUserID}&sOrganisationID={sOrganisationID}")>
    Function SaveClientContact(JSONDataStream As Stream, sUserID As String, sOrganisationID As String) As SQLResult

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClientJobList(sUserID As String, sOrganisationID As String, sClientID As String) As List(Of ComboLookup)

    ''' <summary>
    ''' Query binding works as in GetClient; every ID parameter is a String, so the caller's text
    ''' reaches the implementation unparsed and any conversion to a number happens there.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClientJobListByStatus(sUserID As String, sOrganisationID As String, sStatusID As String) As List(Of ComboLookup)

    ''' <summary>
    ''' Unlike the other single-record reads here, it is keyed by job ID alone, not by client.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClientJob(sUserID As String, sOrganisationID As String, sJobID As String) As List(Of Worx24Job)

    ''' <summary>
    ''' It uses the same body-plus-query pattern as SaveClientContact: the query carries sUserID and
    ''' sOrganisationID, and the Stream carries the rest.
    ''' </summary>
    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json, UriTemplate:="UpdateClientJob?sUserID={sUserID}&sOrganisationID={sOrganisationID}")>
    Function UpdateClientJob(JSONDataStream As Stream, sUserID As String, sOrganisationID As String) As SQLResult

    ''' <summary>
    ''' It takes no client or job, only the user and organisation pair that every call in this
    ''' contract sends.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClientJobStatusList(sUserID As String, sOrganisationID As String) As List(Of ComboLookup)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClientProductServiceList(sUserID As String, sOrganisationID As String, sClientID As String) As List(Of ComboLookup)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClientProductService(sUserID As String, sOrganisationID As String, sClientID As String, sServiceProductID As String) As List(Of Worx24ClientProductService)

    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json, UriTemplate:="SaveClientProductService?sUserID={sUserID}&sOrganisationID={sOrganisationID}")>
    Function SaveClientProductService(JSONDataStream As Stream, sUserID As String, sOrganisationID As String) As SQLResult

    ''' <summary>
    ''' The list calls return ComboLookup entries, so each item is only an ID and a description;
    ''' GetClientDevice returns the full record.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClientDeviceList(sUserID As String, sOrganisationID As String, sClientID As String) As List(Of ComboLookup)

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetClientDevice(sUserID As String, sOrganisationID As String, sClientID As String, sDeviceID As String) As List(Of Worx24ClientDevice)

    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json, UriTemplate:="SaveClientDevice?sUserID={sUserID}&sOrganisationID={sOrganisationID}")>
    Function SaveClientDevice(JSONDataStream As Stream, sUserID As String, sOrganisationID As String) As SQLResult

    ''' <summary>
    ''' Like GetClientJobStatusList, it needs only the user and organisation.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetDeviceTypeList(sUserID As String, sOrganisationID As String) As List(Of ComboLookup)

End Interface
