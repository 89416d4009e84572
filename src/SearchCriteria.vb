' Carries a search request made of a criteria string, a sort order string and a maximum record
' count, each exposed as a plain read/write property with no checks.
Option Explicit On
Public Class SearchCriteria
#Region "Variables"
	Private sSearchCriteria As String
	Private sSortOrder As String
	Private iMaxRecords As Integer
#End Region

#Region "Properties"
	'Bind properties to variables
	Public Property SearchCriteria() As String
		Get
			Return sSearchCriteria
		End Get
		Set(ByVal value As String)
			sSearchCriteria = value
		End Set
	End Property

	Public Property SortOrder() As String
		Get
			Return sSortOrder
		End Get
		Set(ByVal value As String)
			sSortOrder = value
		End Set
	End Property

	''' <summary>
	''' No range is enforced, so zero or negative counts are stored as given.
	''' </summary>
	Public Property MaxRecords() As Integer
		Get
			Return iMaxRecords
		End Get
		Set(ByVal value As Integer)
			iMaxRecords = value
		End Set
	End Property

#End Region

    Public Sub New()

    End Sub
#Region "Methods"
	'Class methods
	#End Region

End Class
