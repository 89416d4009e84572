' Data contract for a product or service held against a client, with its ID, description, account
' reference, user name, password and notes. The data-contract serializer follows the DataMember
' marks on the private fields, so every field except the client ID is carried. Each property
' simply reads or writes its field.
Option Explicit On
Imports System.Runtime.Serialization
<Serializable()> <DataContract()>
Public Class Worx24ClientProductService
#Region "Variables"
    ''' <summary>
    ''' Without DataMember this field is left out of data-contract serialization, so ClientID
    ''' arrives as zero after deserialization.
    ''' </summary>
    Private iClientID As Integer
    ''' <summary>
    ''' DataMember sits on the private fields, so the serialized element names are the field names,
    ''' such as iProductServiceID, not the property names; renaming a field changes the contract.
    ''' </summary>
    <DataMember()> Private iProductServiceID As Integer
    <DataMember()> Private sDescription As String
    <DataMember()> Private sAccountRef As String
    <DataMember()> Private sUserName As String
    <DataMember()> Private sPassword As String
    <DataMember()> Private sNotes As String
#End Region

#Region "Properties"
    'Bind properties to variables
    Public Property ClientID() As Integer
        Get
            Return iClientID
        End Get
        Set(ByVal value As Integer)
            iClientID = value
        End Set
    End Property

    Public Property ProductServiceID() As Integer
        Get
            Return iProductServiceID
        End Get
        Set(ByVal value As Integer)
            iProductServiceID = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return sDescription
        End Get
        Set(ByVal value As String)
            sDescription = value
        End Set
    End Property

    Public Property AccountRef() As String
        Get
            Return sAccountRef
        End Get
        Set(ByVal value As String)
            sAccountRef = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return sUserName
        End Get
        Set(ByVal value As String)
            sUserName = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return sPassword
        End Get
        Set(ByVal value As String)
            sPassword = value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return sNotes
        End Get
        Set(ByVal value As String)
            sNotes = value
        End Set
    End Property

#End Region

End Class
