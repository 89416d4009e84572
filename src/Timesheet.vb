' Serializable data contract for one timesheet log entry: who acted, by user and organisation IDs,
' what the action was, and when and where it happened. Every DataMember property stores its
' private field unchanged, with no validation.
Imports System.Runtime.Serialization

<DataContract>
<Serializable>
Public Class Timesheet

    Private iLogID As Integer
    Private iUserID As Integer
    Private iOrganisationID As Integer
    ''' <summary>
    ''' Date and time are held as two separate strings rather than a DateTime. Their format is
    ''' whatever the sender supplies, and nothing here parses it.
    ''' </summary>
    Private sActionDate As String
    Private sActionTime As String
    Private sAction As String
    ''' <summary>
    ''' The coordinates are also strings, so they keep the sender's exact text and precision, with
    ''' no numeric range check.
    ''' </summary>
    Private sLatitude As String
    Private sLongitude As String

    <DataMember>
    Public Property LogID() As Integer
        Get
            Return iLogID
        End Get
        Set(ByVal value As Integer)
            iLogID = value
        End Set
    End Property

    <DataMember>
    Public Property UserID() As Integer
        Get
            Return iUserID
        End Get
        Set(ByVal value As Integer)
            iUserID = value
        End Set
    End Property

    <DataMember>
    Public Property OrganisationID() As Integer
        Get
            Return iOrganisationID
        End Get
        Set(ByVal value As Integer)
            iOrganisationID = value
        End Set
    End Property

    <DataMember>
    Public Property ActionDate() As String
        Get
            Return sActionDate
        End Get
        Set(ByVal value As String)
            sActionDate = value
        End Set
    End Property

    <DataMember>
    Public Property ActionTime() As String
        Get
            Return sActionTime
        End Get
        Set(ByVal value As String)
            sActionTime = value
        End Set
    End Property

    <DataMember>
    Public Property Action() As String
        Get
            Return sAction
        End Get
        Set(ByVal value As String)
            sAction = value
        End Set
    End Property

    <DataMember>
    Public Property Latitude() As String
        Get
            Return sLatitude
        End Get
        Set(ByVal value As String)
            sLatitude = value
        End Set
    End Property

    <DataMember>
    Public Property Longitude() As String
        Get
            Return sLongitude
        End Get
        Set(ByVal value As String)
            sLongitude = value
        End Set
    End Property

End Class
