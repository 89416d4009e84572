' Data contract for a job, holding its ID, title, description, status ID and status description,
' engineer name and a Double value. Every field is marked DataMember, so all seven are serialized
' under their private field names. Each property only reads or writes its field, with no
' validation or derived values.
Option Explicit On
Imports System.Runtime.Serialization
<System.Serializable()> _
<System.Runtime.Serialization.DataContract()> _
Public Class Worx24Job
#Region "Variables"
    ''' <summary>
    ''' Renaming any of these fields changes its serialized element name, which breaks callers that
    ''' expect the old name.
    ''' </summary>
    <DataMember()> Private iJobID As Integer
    <DataMember()> Private sJobTitle As String
    <DataMember()> Private sDescription As String
    ''' <summary>
    ''' StatusID and StatusDescription are stored separately; nothing here keeps the description in
    ''' step with the ID.
    ''' </summary>
    <DataMember()> Private iStatusID As Integer
    <DataMember()> Private sStatusDescription As String
    <DataMember()> Private sEngineerName As String
    <DataMember()> Private dValue As Double
#End Region

#Region "Properties"
    'Bind properties to variables
    Public Property JobID() As Integer
        Get
            Return iJobID
        End Get
        Set(ByVal value As Integer)
            iJobID = value
        End Set
    End Property

    Public Property JobTitle() As String
        Get
            Return sJobTitle
        End Get
        Set(ByVal value As String)
            sJobTitle = value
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

    Public Property StatusID() As Integer
        Get
            Return iStatusID
        End Get
        Set(ByVal value As Integer)
            iStatusID = value
        End Set
    End Property

    Public Property StatusDescription() As String
        Get
            Return sStatusDescription
        End Get
        Set(ByVal value As String)
            sStatusDescription = value
        End Set
    End Property

    Public Property EngineerName() As String
        Get
            Return sEngineerName
        End Get
        Set(ByVal value As String)
            sEngineerName = value
        End Set
    End Property

    ''' <summary>
    ''' The value is a Double, so decimal amounts such as 0.1 are held as binary approximations and
    ''' sums can drift slightly.
    ''' </summary>
    Public Property Value() As Double
        Get
            Return dValue
        End Get
        Set(ByVal newValue As Double)
            dValue = newValue
        End Set
    End Property

#End Region
End Class
