Imports System.Collections.Generic
Imports System.ComponentModel

Imports JalnoNix

#Region "Operators"

''' <summary>
''' Represents a Operators
''' </summary>
<DataObject()>
Public Class Operators
    Inherits RSBase
    '
#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the Operators class.
    ''' </summary>
    Public Sub New(ByVal alertOperator As String, ByVal sortOrder As Integer)
        ' SortOrder is stored as given. No ordering is applied in this class.
        Me.AlertOperator = alertOperator
        Me.SortOrder = sortOrder
    End Sub

#End Region

#Region "Properties"

    Private _AlertOperator As String = ""
    Public Property AlertOperator() As String
        Get
            Return _AlertOperator
        End Get
        Set(ByVal value As String)
            _AlertOperator = value
        End Set
    End Property

    Private _SortOrder As Integer = 0
    Public Property SortOrder() As Integer
        Get
            Return _SortOrder
        End Get
        Set(ByVal value As Integer)
            _SortOrder = value
        End Set
    End Property

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Returns a Operators object filled with the data taken from the Operators
    ''' </summary>
    Private Shared Function GetOperatorFromOperatorDetails(ByVal record As OperatorDetails) As Operators
        If IsNothing(record) Then
            Return Nothing
        Else
            ' A missing record maps to Nothing rather than to an Operators with an empty
            ' AlertOperator.
            Return New Operators(record.AlertOperator, record.SortOrder)
        End If
    End Function

    ''' <summary>
    ''' Returns a list of Operators objects filled with the data taken from the Operators
    ''' </summary>
    Private Shared Function _
        GetOperatorListFromOperatorDetailsList(ByVal recordset As List(Of OperatorDetails)) _
        As List(Of Operators)
        '
        Dim results As New List(Of Operators)
        ' The list keeps the order the data layer returns. A Nothing recordset throws here.
        For Each r As OperatorDetails In recordset
            results.Add(GetOperatorFromOperatorDetails(r))
        Next r

        Return results
    End Function

    ''' <summary>
    ''' Returns a collection of Operators objects.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)>
    Public Shared Function GetOperators() As List(Of Operators)
        ' Nothing in this class writes operators, so this key is filled here and never purged
        ' by this class.
        Dim cacheKey As String = "operators"

        ' A cached list is returned only when caching is enabled and the entry is not Nothing.
        Dim cached As Object = If(Settings.Report.EnableCaching, Cache(cacheKey), Nothing)
        If Not IsNothing(cached) Then
            Return DirectCast(cached, List(Of Operators))
        Else
            Dim results As List(Of Operators) =
                    GetOperatorListFromOperatorDetailsList(SiteProvider.GeneralData.GetAlertOperators())

            CacheData(cacheKey, results)

            Return results
        End If
    End Function

#End Region
End Class

#End Region
