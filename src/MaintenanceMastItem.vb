Imports System.Runtime.Serialization

''' <summary>
''' One inspected item of a mast, with its condition and images.
''' </summary>
<DataContract>
<Serializable>
Public Class MaintenanceMastItem

    ''' <summary>
    ''' Not serialized: the properties carry the DataMember attributes, so the JSON keys are the
    ''' property names.
    ''' </summary>
    Private iJobID As Integer
    Private iMastID As Integer
    Private iItemID As Integer
    Private sComment As String
    Private iConditionCode As Integer
    Private sRecommendation As String
    Private sImageID As String
    Private sImageID2 As String

    ''' <summary>
    ''' JobID, MastID and ItemID together place the item; RemoveMastItem names the last one
    ''' sMastItemID in its query, but in this body it is ItemID.
    ''' </summary>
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
    Public Property MastID() As Integer
        Get
            Return iMastID
        End Get
        Set(ByVal value As Integer)
            iMastID = value
        End Set
    End Property

    <DataMember>
    Public Property ItemID() As Integer
        Get
            Return iItemID
        End Get
        Set(ByVal value As Integer)
            iItemID = value
        End Set
    End Property

    ''' <summary>
    ''' Free text, like Recommendation.
    ''' </summary>
    <DataMember>
    Public Property Comment() As String
        Get
            Return sComment
        End Get
        Set(ByVal value As String)
            sComment = value
        End Set
    End Property

    ''' <summary>
    ''' ConditionCode is an Integer, and an item posted without it carries 0.
    ''' </summary>
    <DataMember>
    Public Property ConditionCode() As Integer
        Get
            Return iConditionCode
        End Get
        Set(ByVal value As Integer)
            iConditionCode = value
        End Set
    End Property

    <DataMember>
    Public Property Recommendation() As String
        Get
            Return sRecommendation
        End Get
        Set(ByVal value As String)
            sRecommendation = value
        End Set
    End Property

    ''' <summary>
    ''' ImageID and ImageID2 are strings, giving two image slots per item; left unset, they go out
    ''' as null.
    ''' </summary>
    <DataMember>
    Public Property ImageID() As String
        Get
            Return sImageID
        End Get
        Set(ByVal value As String)
            sImageID = value
        End Set
    End Property

    ''' <summary>
    ''' The serialized order is alphabetical: Comment, ConditionCode, ImageID, ImageID2, ItemID,
    ''' JobID, MastID, Recommendation.
    ''' </summary>
    <DataMember>
    Public Property ImageID2() As String
        Get
            Return sImageID2
        End Get
        Set(ByVal value As String)
            sImageID2 = value
        End Set
    End Property

End Class
