' Plain data contract for a job's numeric ID and title. Both DataMember properties simply store
' and return their private fields, so serializers read and write them by name.
Imports System.Runtime.Serialization

<DataContract>
<Serializable>
Public Class Job

    Private iJobID As Integer
    Private sJobTitle As String

    <DataMember>
    Public Property JobID() As Integer
        Get
            Return iJobID
        End Get
        Set(ByVal value As Integer)
            iJobID = value
        End Set
    End Property
    <DataMember>
    Public Property JobTitle() As String
        Get
            Return sJobTitle
        End Get
        Set(ByVal value As String)
            sJobTitle = value
        End Set
    End Property

End Class
