Imports System.IO
Imports System.ServiceModel
Imports System.ServiceModel.Web

''' <summary>
''' The log-in shared by the client apps.
''' </summary>
<ServiceContract()>
Public Interface IGlobalServices

    <OperationContract()>
    <WebGet(ResponseFormat:=WebMessageFormat.Json)>
    Function ValidateLogin(sEmailAddress As String, sPassword As String) As LoginResult

End Interface
