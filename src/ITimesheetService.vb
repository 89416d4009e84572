Imports System.IO
Imports System.ServiceModel
Imports System.ServiceModel.Web

''' <summary>
''' Timesheets and engineers' time.
''' </summary>
<ServiceContract()>
Public Interface ITimesheetService

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function ValidateLogin(sEmailAddress As String, sPassword As String) As LoginResult

    ''' <summary>
    ''' It returns a list of Timesheet for the query-bound user and organisation, serialized as a
    ''' JSON array.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetTimesheetRecord(sUserID As String, sOrganisationID As String) As List(Of Timesheet)

    ''' <summary>
    ''' With no UriTemplate and a lone Stream parameter, POST NewTimeSheetRecord passes the raw body
    ''' through untouched; unlike the Lordedor saves, there is no user or organisation in the query,
    ''' so this contract can receive them only in the body.
    ''' </summary>
    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json)>
    Function NewTimeSheetRecord(JSONDataStream As Stream) As SQLResult

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetJobsByUser(sUserID As String, sOrganisationID As String) As List(Of Job)

    ''' <summary>
    ''' sDate is a string, so its format is whatever the implementation parses; nothing in the
    ''' binding checks it.
    ''' </summary>
    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function GetTimesheetDetails(sUserID As String, sOrganisationID As String, sJobID As String, sDate As String) As List(Of JobEngineerTime)

    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json)>
    Function SaveTimesheetDetails(JSONDataStream As Stream) As SQLResult

    ''' <summary>
    ''' Not an operation: ByRef results can't cross the web binding, so only the class and its callers use it.
    ''' </summary>
    Sub GetDatabaseDetails(ByRef sDatabaseName As String, ByRef sDatabaseUser As String, ByVal sUserID As String, ByVal sOrganisationID As String)
End Interface
