Imports System.Runtime.Serialization

''' <summary>
''' One entry of a drop-down list: the ID and Value columns of a lookup procedure.
''' </summary>
<DataContract>
<Serializable>
Public Class ComboLookup

    Private iTypeID As Integer
    Private sTypeDescription As String

    <DataMember>
    Public Property TypeID() As Integer
        Get
            Return iTypeID
        End Get
        Set(ByVal value As Integer)
            iTypeID = value
        End Set
    End Property

    <DataMember>
    Public Property TypeDescription() As String
        Get
            Return sTypeDescription
        End Get
        Set(ByVal value As String)
            sTypeDescription = value
        End Set
    End Property

End Class
