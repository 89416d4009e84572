Imports System.IO
Imports System.Net
Imports System.ServiceModel.Web
Imports System.Web.Script.Serialization
Imports MySqlConnector
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Seeds the tests' own rows, then starts the five services through host/'s code on their own
''' port. The services share one connection in module fields, so the tests call them one at a time.
''' </summary>
Public Class ServicesFixture
    Implements IDisposable

    Public Const BaseAddress As String = "http://localhost:8090/"
    Private ReadOnly uHosts As List(Of WebServiceHost)

    Public Sub New()
        RunSql("MainDb", "AppUser", File.ReadAllText("SeedMainDb.sql"))
        uHosts = Host.ServiceHosts.StartServices(BaseAddress)
    End Sub

    Public Shared Function Connect(sDatabase As String, sUser As String) As MySqlConnection
        Dim uConnection As New MySqlConnection($"Server={Environment.GetEnvironmentVariable("ADODB_SERVER")};User ID={sUser};Password=PASSWORD_PLACEHOLDER;Database={sDatabase}")
        uConnection.Open()
        Return uConnection
    End Function

    Public Shared Sub RunSql(sDatabase As String, sUser As String, sSql As String)
        Using uConnection = Connect(sDatabase, sUser), uCommand As New MySqlCommand(sSql, uConnection)
            uCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>A GET on the address scheme, its JSON answer parsed.</summary>
    Public Shared Function GetJson(sPath As String) As Object
        Using uClient As New WebClient
            Return New JavaScriptSerializer().DeserializeObject(uClient.DownloadString(BaseAddress & sPath))
        End Using
    End Function

    ''' <summary>A POST of a JSON body, its JSON answer parsed.</summary>
    Public Shared Function PostJson(sPath As String, sBody As String) As Object
        Using uClient As New WebClient
            uClient.Headers(HttpRequestHeader.ContentType) = "application/json"
            Return New JavaScriptSerializer().DeserializeObject(uClient.UploadString(BaseAddress & sPath, "POST", sBody))
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        uHosts.ForEach(Sub(uHost) uHost.Close())
    End Sub
End Class

<CollectionDefinition("Services")>
Public Class ServicesCollection
    Implements ICollectionFixture(Of ServicesFixture)
End Class
