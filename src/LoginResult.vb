' Data contract returned for a login attempt, carrying a success flag, a status description and
' the user and organisation IDs. Each DataMember property only stores and returns its private
' field, with no checks.
Imports System.Runtime.Serialization

<DataContract>
Public Class LoginResult

    Private sSuccess As String
    Private sDescription As String
    Private iUserID As Integer
    Private iOrganisationID As Integer

    ''' <summary>
    ''' The flag is typed String rather than Boolean, so it is serialized as whatever text was
    ''' assigned.
    ''' </summary>
    <DataMember>
    Public Property WasSuccessful() As String
        Get
            Return sSuccess
        End Get
        Set(ByVal value As String)
            sSuccess = value
        End Set
    End Property
    <DataMember>
    Public Property StatusDescription() As String
        Get
            Return sDescription
        End Get
        Set(ByVal value As String)
            sDescription = value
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


End Class
