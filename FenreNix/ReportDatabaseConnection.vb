' Links a report to a database connection at a given connection index and stores those links
' through SiteProvider.GeneralData using ReportDatabaseConnectionDetails.
' GetReportDBConnectionByConnectionID lists the links for one connection under a per-connection
' cache key, and every write calls the provider and then PurgeCacheItems.
' InsertReportDatabaseConnection and UpdateReportDatabaseConnection together form an upsert keyed
' by report ID and connection index. The insert hands off to the update when such a link already
' exists, and the update changes only the connection ID.
Imports System.Collections.Generic
Imports System.ComponentModel

Imports JalnoNix

#Region "ReportDatabaseConnection"

''' <summary>
''' Represents a ReportDatabaseConnection
''' </summary>
<DataObject()>
Public Class ReportDatabaseConnection
    Inherits RSBase
    '
#Region "Variables and Properties"

    Private _ReportID As Integer = 0
    Public Property ReportID() As Integer
        Get
            Return _ReportID
        End Get
        Set(ByVal value As Integer)
            _ReportID = value
        End Set
    End Property

    Private _ConnectionID As Integer = 0
    Public Property ConnectionID() As Integer
        Get
            Return _ConnectionID
        End Get
        Set(ByVal value As Integer)
            _ConnectionID = value
        End Set
    End Property

    ''' <summary>
    ''' Together with ReportID, this is the pair the insert and update methods use to find an
    ''' existing link.
    ''' </summary>
    Private _ConnectionIndex As Integer = 0
    Public Property ConnectionIndex() As Integer
        Get
            Return _ConnectionIndex
        End Get
        Set(ByVal value As Integer)
            _ConnectionIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Filled only when a link is built from provider details. The insert path never sets it.
    ''' </summary>
    Private _ReportTitle As String = ""
    Public Property ReportTitle() As String
        Get
            Return _ReportTitle
        End Get
        Set(ByVal value As String)
            _ReportTitle = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(
        ByVal ID As Integer,
        ByVal reportID As Integer,
        ByVal connectionID As Integer,
        ByVal connectionIndex As Integer,
        ByVal reportTitle As String)
        Me.ID = ID
        Me.ReportID = reportID
        Me.ConnectionID = connectionID
        Me.ConnectionIndex = connectionIndex
        Me.ReportTitle = reportTitle
    End Sub

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Returns a ReportDatabaseConnection object filled with the data taken from the ReportDatabaseConnection
    ''' </summary>
    Private Shared Function _
        GetReportDatabaseConnectionFromReportDatabaseConnectionDetails(
            ByVal record As ReportDatabaseConnectionDetails) As ReportDatabaseConnection

        ' A missing record maps to Nothing, and the list helper keeps such entries as Nothing.
        If IsNothing(record) Then
            Return Nothing
        Else
            Return New ReportDatabaseConnection(
                record.ID,
                record.ReportID,
                record.ConnectionID,
                record.ConnectionIndex,
                record.ReportTitle)
        End If
    End Function

    ''' <summary>
    ''' Returns a list of ReportDatabaseConnection objects filled with the data taken from the ReportDatabaseConnection
    ''' </summary>
    Private Shared Function _
        GetReportDatabaseConnectionListFromReportDatabaseConnectionDetailsList(
            ByVal recordset As List(Of ReportDatabaseConnectionDetails)) _
        As List(Of ReportDatabaseConnection)
        '
        Dim results As New List(Of ReportDatabaseConnection)
        ' The recordset must not be Nothing, or For Each throws. An empty recordset gives an empty
        ' list.
        For Each r As ReportDatabaseConnectionDetails In recordset
            results.Add(GetReportDatabaseConnectionFromReportDatabaseConnectionDetails(r))
        Next r

        Return results
    End Function

    ''' <summary>
    ''' Returns a collection of objects that are related 
    ''' to the specified object.
    ''' </summary>
    ''' <param name="connectionID">The ConnectionID of the object to retrieve related objects for.</param>
    Public Shared Function GetReportDBConnectionByConnectionID(ByVal connectionID As Integer) _
        As List(Of ReportDatabaseConnection)
        '
        Dim cacheKey As String = "reportDatabaseConnection_ID" & connectionID.ToString
        '
        If Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            ' Keys are per connection. For example, connectionID 7 is cached as
            ' "reportDatabaseConnection_ID7". A cached Nothing counts as a miss.
            Return DirectCast(Cache(cacheKey), List(Of ReportDatabaseConnection))
        Else
            Dim results As List(Of ReportDatabaseConnection) =
                    GetReportDatabaseConnectionListFromReportDatabaseConnectionDetailsList(
                        SiteProvider.GeneralData.GetReportDatabaseConnectionByConnectionID(connectionID))

            ' The list goes to CacheData even when caching is off. RSBase decides what is kept.
            CacheData(cacheKey, results)

            Return results
        End If
    End Function

    ''' <summary>
    ''' Inserts a ReportDatabaseConnection to the rs.
    ''' 
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Insert, True)>
    Public Shared Function InsertReportDatabaseConnection(
        ByVal reportID As Integer, ByVal connectionID As Integer, ByVal connectionIndex As Integer) As Integer
        '
        Dim result As Integer

        ' A link for this report and index already exists, so its connection ID is changed in
        ' place rather than adding a second row for the same pair.
        If SiteProvider.GeneralData.DoesReportDatabaseConnectionExist(reportID, connectionIndex) = True Then
            UpdateReportDatabaseConnection(reportID, connectionID, connectionIndex)

            ' The update's Boolean is discarded. -1 only signals that no new row, and so no new
            ' key, was created; it does not say whether the update wrote anything.
            result = -1 ' no primary key
        Else
            ' New details are built from the three IDs alone, so an inserted link carries no
            ' report title.
            Dim details As _
                    New ReportDatabaseConnectionDetails(reportID, connectionID, connectionIndex)
            '
            result = SiteProvider.GeneralData.InsertReportDatabaseConnection(details)
        End If

        PurgeCacheItems("reportDatabaseConnection")

        Return result
    End Function


    ''' <summary>
    ''' Updates a ReportDatabaseConnection.
    ''' </summary>
    ''' <param name="reportID">The id of the Report.</param>
    ''' <param name="connectionID">The id of the ReportDatabaseConnection.</param>
    <DataObjectMethod(DataObjectMethodType.Update, True)>
    Public Shared Function UpdateReportDatabaseConnection(
        ByVal reportID As Integer, ByVal connectionID As Integer, ByVal connectionIndex As Integer) As Boolean
        ' Stays False unless a write is made. False therefore also means there was no matching
        ' link or the connection ID was already the same, not only that an update failed.
        Dim success As Boolean = False

        Dim details As _
                ReportDatabaseConnectionDetails =
                    SiteProvider.GeneralData.GetReportDatabaseConnectionByReportID(reportID, connectionIndex)

        ' For example, the stored link for report 12 at index 0 points to connection 3. Calling
        ' with 3 skips the write and returns False. Calling with 5 sets ConnectionID to 5 and
        ' returns the provider's result.
        If (Not details Is Nothing) AndAlso details.ConnectionID <> connectionID Then
            details.ConnectionID = connectionID
            success = SiteProvider.GeneralData.UpdateReportDatabaseConnectionByReportID(details)
        End If

        ' The purge runs even when no write was made.
        PurgeCacheItems("reportDatabaseConnection")

        Return success
    End Function


    ''' <summary>
    ''' Deletes related objects from the rs.
    ''' 
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete, False)>
    Public Shared Function DeleteReportDatabaseConnectionByConnectionID(ByVal connectionID As Integer) As Boolean
        ' The provider's Boolean is returned as it is, and the purge runs regardless of it.
        Dim result As Boolean = SiteProvider.GeneralData.DeleteReportDatabaseConnectionByConnectionID(connectionID)

        PurgeCacheItems("reportDatabaseConnection")

        Return result
    End Function

    ''' <summary>
    ''' Deletes related objects from the rs.
    ''' 
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete, False)>
    Public Shared Function DeleteReportDatabaseConnectionByReportID(ByVal reportID As Integer) As Boolean
        Dim result As Boolean = SiteProvider.GeneralData.DeleteReportDatabaseConnectionByReportID(reportID)

        PurgeCacheItems("reportDatabaseConnection")

        Return result
    End Function

#End Region

End Class

#End Region
