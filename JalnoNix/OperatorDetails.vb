''' <summary>
''' Holds one alert operator string with a sort order, defaulting to empty and 0.
''' </summary>
Public Class OperatorDetails
    Inherits DetailsBase

    Private _AlertOperator As String = ""
    Public Property AlertOperator() As String
        Get
            Return _AlertOperator
        End Get
        Set(ByVal Value As String)
            _AlertOperator = Value
        End Set
    End Property

    Private _SortOrder As Integer = 0
    Public Property SortOrder() As Integer
        Get
            Return _SortOrder
        End Get
        Set(ByVal Value As Integer)
            _SortOrder = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub ' New

    ''' <summary>
    ''' ID is not set and stays 0; only the operator text and sort order are filled.
    ''' </summary>
    Public Sub New(ByVal alertOperator As String, ByVal sortOrder As Integer)
        MyBase.New()
        Me.AlertOperator = alertOperator
        Me.SortOrder = sortOrder
    End Sub

End Class
