' Stand-in for Microsoft ADO (ADODB), which is COM and can't be had here. It holds only the
' members the services call and hands each command on to MySqlConnector against MariaDB, which
' stands in for SQL Server. The environment variable ADODB_SERVER, when set, replaces the
' connection string's Server. Like ADO, it refuses a text longer than its parameter's size.
Imports System.Data.Common
Imports MySqlConnector

Public Enum CommandTypeEnum
    adCmdStoredProc = 4
End Enum

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum

Public Enum ParameterDirectionEnum
    adParamInput = 1
End Enum

Public Enum DataTypeEnum
    adSmallInt = 2
    adInteger = 3
    adDouble = 5
    adCurrency = 6
    adDate = 7
    adTinyInt = 16
    adBigInt = 20
    adDBTime = 134
    adVarChar = 200
End Enum

Public Class Connection
    Public Property ConnectionString As String
    Public Property CommandTimeout As Integer
    Public Property State As ObjectStateEnum

    ''' <summary>
    ''' Checks the login at once, as ADO does, then lets the real connection go: each Execute
    ''' opens its own, so Close and dropping the references leave nothing open.
    ''' </summary>
    Public Sub Open()
        Using uConnection = CreateConnection()
            uConnection.Open()
        End Using
        State = ObjectStateEnum.adStateOpen
    End Sub

    Public Sub Close()
        State = ObjectStateEnum.adStateClosed
    End Sub

    Friend Function CreateConnection() As MySqlConnection
        Dim uOleDb As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
        Dim Part = Function(sKey As String) If(uOleDb.ContainsKey(sKey), CStr(uOleDb(sKey)), "")
        Dim uBuilder As New MySqlConnectionStringBuilder With {
            .Server = If(Environment.GetEnvironmentVariable("ADODB_SERVER"), Part("Server")),
            .UserID = Part("User ID"),
            .Password = Part("Password"),
            .Database = Part("DATABASE")}
        Return New MySqlConnection(uBuilder.ConnectionString)
    End Function
End Class

Public Class Parameter
    Public Property Name As String
    Public Property Type As DataTypeEnum
    Public Property Direction As ParameterDirectionEnum
    Public Property Size As Integer
    Public Property Value As Object

    ''' <summary>
    ''' The value turned into the parameter's type as ADO would, so that a date or a time given
    ''' as text reaches MariaDB as one. Nothing goes as NULL.
    ''' </summary>
    Friend Function ConvertedValue() As Object
        If Value Is Nothing OrElse IsDBNull(Value) Then Return DBNull.Value
        Select Case Type
            Case DataTypeEnum.adDate : Return CDate(Value)
            Case DataTypeEnum.adDBTime : Return CDate(Value).TimeOfDay
            Case DataTypeEnum.adVarChar
                If Len(CStr(Value)) > Size Then Throw New ArgumentException($"The value of {Name} is longer than its size, {Size}.")
                Return CStr(Value)
            Case DataTypeEnum.adDouble : Return CDbl(Value)
            Case DataTypeEnum.adCurrency : Return CDec(Value)
            Case DataTypeEnum.adBigInt : Return CLng(Value)
            Case Else : Return CInt(Value)
        End Select
    End Function
End Class

Public Class Parameters
    Inherits List(Of Parameter)

    Public Sub Append(uParameter As Parameter)
        Add(uParameter)
    End Sub
End Class

Public Class Command
    Public Property ActiveConnection As Connection
    Public Property CommandType As CommandTypeEnum
    Public Property CommandTimeout As Integer
    Public Property CommandText As String
    Public ReadOnly Property Parameters As New Parameters

    Public Function CreateParameter(Name As String, Type As DataTypeEnum, Direction As ParameterDirectionEnum, Size As Integer, Value As Object) As Parameter
        Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
    End Function

    ''' <summary>
    ''' Runs CommandText as a stored procedure and reads its first result set whole, so the
    ''' recordset outlives the connection, which is closed before returning.
    ''' </summary>
    Public Function Execute() As Recordset
        Dim uRecordset As New Recordset
        Using uConnection = ActiveConnection.CreateConnection()
            uConnection.Open()
            Using uMySqlCommand As New MySqlCommand(CommandText, uConnection)
                uMySqlCommand.CommandType = Data.CommandType.StoredProcedure
                uMySqlCommand.CommandTimeout = CommandTimeout
                For Each uParameter In Parameters
                    uMySqlCommand.Parameters.AddWithValue(uParameter.Name, uParameter.ConvertedValue())
                Next
                Using uReader = uMySqlCommand.ExecuteReader()
                    For i = 0 To uReader.FieldCount - 1
                        uRecordset.Names.Add(uReader.GetName(i))
                    Next
                    While uReader.Read()
                        Dim oValues(uReader.FieldCount - 1) As Object
                        uReader.GetValues(oValues)
                        uRecordset.Rows.Add(oValues)
                    End While
                End Using
            End Using
        End Using
        Return uRecordset
    End Function
End Class

Public Class Field
    Public Property Value As Object
End Class

Public Class Fields
    Private ReadOnly uRecordset As Recordset

    Friend Sub New(uOwner As Recordset)
        uRecordset = uOwner
    End Sub

    ''' <summary>
    ''' A field by its name, in any case, of the current row; like ADO it fails at EOF and for an
    ''' unknown name. A TIME value comes back as a Date on 30/12/1899, as ADO gives it.
    ''' </summary>
    Default Public ReadOnly Property Item(sName As String) As Field
        Get
            If uRecordset.EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Dim iIndex = uRecordset.Names.FindIndex(Function(n) String.Equals(n, sName, StringComparison.OrdinalIgnoreCase))
            If iIndex < 0 Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
            Dim oValue = uRecordset.Rows(uRecordset.Position)(iIndex)
            If TypeOf oValue Is TimeSpan Then oValue = New Date(1899, 12, 30).Add(oValue)
            Return New Field With {.Value = oValue}
        End Get
    End Property
End Class

Public Class Recordset
    Friend ReadOnly Names As New List(Of String)
    Friend ReadOnly Rows As New List(Of Object())
    Friend Position As Integer

    Public ReadOnly Property Fields As New Fields(Me)

    Default Public ReadOnly Property Item(sName As String) As Field
        Get
            Return Fields(sName)
        End Get
    End Property

    Public ReadOnly Property EOF As Boolean
        Get
            Return Position >= Rows.Count
        End Get
    End Property

    Public Sub MoveNext()
        Position += 1
    End Sub
End Class
