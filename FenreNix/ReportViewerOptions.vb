' Holds report-viewer print settings, each row carrying an ID, a user ID and a print mode, and
' moves them between callers and SiteProvider.GeneralData through ReportViewerOptionsDetails.
' GetReportViewerOptions caches the full list, and GetReportViewerGlobalPrintMode caches a single
' print-mode string under its own key. Both consult the cache only when
' Settings.Report.EnableCaching is on. UpdateReportViewerOption sends only a print mode, with no
' user or ID, and then purges the "reportViewerOptions" key.
Imports System.Collections.Generic
Imports System.ComponentModel

Imports JalnoNix

''' <summary>
''' Represents a ReportViewerOptions
''' </summary>
<DataObject()>
Public Class ReportViewerOptions
    Inherits RSBase
    '
#Region "Variables and Properties"

    Private _UserID As Integer = 0
    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal value As Integer)
            _UserID = value
        End Set
    End Property

    Private _PrintMode As String = ""
    Public Property PrintMode() As String
        Get
            Return _PrintMode
        End Get
        Set(ByVal value As String)
            _PrintMode = value
        End Set
    End Property


#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal ID As Integer, ByVal userID As Integer, ByVal printMode As String)
        Me.ID = ID
        Me.UserID = userID
        Me.PrintMode = printMode
    End Sub

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Returns a ReportViewerOptions object filled with the data taken from the ReportViewerOption
    ''' </summary>
    Private Shared Function _
        GetReportViewerOptionFromReportViewerOptionDetails(
            ByVal record As ReportViewerOptionsDetails) As ReportViewerOptions
        ' A missing record maps to Nothing rather than to an empty options object.
        If IsNothing(record) Then
            Return Nothing
        Else
            Return New ReportViewerOptions(
                record.ID,
                record.UserID,
                record.PrintMode)
        End If
    End Function

    ''' <summary>
    ''' Returns a list of ReportViewerOptions objects filled with the data taken from the ReportViewerOption
    ''' </summary>
    Private Shared Function _
        GetReportViewerOptionListFromReportViewerOptionDetailsList(
            ByVal recordset As List(Of ReportViewerOptionsDetails)) _
        As List(Of ReportViewerOptions)
        '
        Dim results As New List(Of ReportViewerOptions)
        ' The recordset must not be Nothing, or For Each throws. Nothing entries pass through into
        ' the result unchanged.
        For Each r As ReportViewerOptionsDetails In recordset
            results.Add(GetReportViewerOptionFromReportViewerOptionDetails(r))
        Next r

        Return results
    End Function

    ''' <summary>
    ''' Returns a collection of ReportViewerOptions objects.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)>
    Public Shared Function GetReportViewerOptions() As List(Of ReportViewerOptions)
        '
        Dim cacheKey As String = "reportViewerOptions"

        If Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            ' Reached only when caching is on and the entry is present. A cached Nothing is
            ' treated as a miss and fetched again.
            Return DirectCast(Cache(cacheKey), List(Of ReportViewerOptions))
        Else
            Dim results As List(Of ReportViewerOptions) =
                    GetReportViewerOptionListFromReportViewerOptionDetailsList(
                        SiteProvider.GeneralData.GetReportViewerOptions())

            ' The list goes to CacheData even when caching is off. RSBase decides what is kept.
            CacheData(cacheKey, results)

            Return results
        End If
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)>
    Public Shared Function GetReportViewerGlobalPrintMode() As String
        ' This key is separate from the list key, so the global print mode can be cached and read
        ' without loading every options row.
        Dim cacheKey As String = "reportViewerOptions-PrintMode"
        Dim result As String = ""

        If Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            ' CStr turns the cached Object back into a String. The branch below is what stores it.
            result = CStr(Cache(cacheKey))
        Else
            result = SiteProvider.GeneralData.GetReportViewerGlobalPrintMode()

            CacheData(cacheKey, result)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Updates a ReportViewerOption.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Update, True)>
    Public Shared Function UpdateReportViewerOption(ByVal printMode As String) As Boolean
        ' Only a print mode is passed, with no user or ID, so which rows change is decided by the
        ' provider. Its Boolean is returned after the purge.
        Dim result As Boolean = SiteProvider.GeneralData.UpdateReportViewerOption(printMode)

        PurgeCacheItems("reportViewerOptions")

        Return result
    End Function

#End Region

End Class
