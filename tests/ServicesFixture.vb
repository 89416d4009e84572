Imports System.IO
Imports System.Net
Imports System.ServiceModel.Web
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports MySqlConnector
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Seeds the tests' own rows, then starts the five services through host/'s code on their own
''' port. The tests share those rows, so they run one at a time.
''' </summary>
Public Class ServicesFixture
    Implements IDisposable

    Public Const BaseAddress As String = "http://localhost:8090/"
    Private ReadOnly uHosts As List(Of WebServiceHost)

    Public Sub New()
        RunSql("MainDb", "AppUser", File.ReadAllText("SeedMainDb.sql"))
        RunSql("OrganisationDb", "OrganisationUser", File.ReadAllText("SeedOrganisationDb.sql"))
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

    ''' <summary>A row that a test's own query reads back from a database.</summary>
    Public Shared Function QueryRow(sDatabase As String, sUser As String, sSql As String) As Dictionary(Of String, Object)
        Using uConnection = Connect(sDatabase, sUser), uCommand As New MySqlCommand(sSql, uConnection), uReader = uCommand.ExecuteReader()
            Assert.True(uReader.Read())
            Return Enumerable.Range(0, uReader.FieldCount).ToDictionary(Function(i) uReader.GetName(i), Function(i) uReader.GetValue(i))
        End Using
    End Function

    ''' <summary>A GET on the address scheme, its JSON answer parsed.</summary>
    Public Shared Function GetJson(sPath As String) As Object
        Using uClient As New WebClient
            Return Parse(uClient.DownloadString(BaseAddress & sPath))
        End Using
    End Function

    ''' <summary>A list of ComboLookup entries as "TypeID TypeDescription".</summary>
    Public Shared Function GetLookup(sPath As String) As String()
        Return DirectCast(GetJson(sPath), Object()).Select(Function(c) $"{c("TypeID")} {c("TypeDescription")}").ToArray()
    End Function

    ''' <summary>A POST of a JSON body, its JSON answer parsed.</summary>
    Public Shared Function PostJson(sPath As String, sBody As String) As Object
        Using uClient As New WebClient
            uClient.Headers(HttpRequestHeader.ContentType) = "application/json"
            Return Parse(uClient.UploadString(BaseAddress & sPath, "POST", sBody))
        End Using
    End Function

    ''' <summary>
    ''' Mono's JavaScriptSerializer reads no time zone in a /Date(...)/ value, so it is dropped first.
    ''' </summary>
    Private Shared Function Parse(sJson As String) As Object
        Return New JavaScriptSerializer().DeserializeObject(Regex.Replace(sJson, "(Date\(-?\d+)[+-]\d{4}\)", "$1)"))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        uHosts.ForEach(Sub(uHost) uHost.Close())
    End Sub
End Class

<CollectionDefinition("Services")>
Public Class ServicesCollection
    Implements ICollectionFixture(Of ServicesFixture)
End Class
