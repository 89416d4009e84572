' Holds a single integer count in a private field, exposed through the _Count read/write property
' with no checks on the value.
Option Explicit On
Public Class CountClass
#Region "Variables"
	Private iCount As Integer
#End Region

#Region "Properties"
	'Bind properties to variables
    Public Property _Count() As Integer
        Get
            Return iCount
        End Get
        Set(ByVal value As Integer)
            iCount = value
        End Set
    End Property
#End Region

    Public Sub New()

    End Sub
#Region "Methods"
	'Class methods
	#End Region

End Class
