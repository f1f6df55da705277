Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports JalnoNix


''' <summary>
''' This class contains the information about a document run
''' </summary>
#Region "Class: DocumentUsage"
''' <summary>
''' Run history of documents per user. Reads go straight to the data layer on every call and are
''' never cached here.
''' </summary>
<DataObjectAttribute()>
Public Class DocumentUsage
    Inherits RSBase
#Region "Member Variables"

    Private _DocumentID As Integer = 0
    Private _UserID As Integer = 0
    ''' <summary>
    ''' Nothing for a Date is its default value, midnight of 1 January 0001, not a null.
    ''' </summary>
    Private _RunDate As Date = Nothing

#End Region

#Region "Properties"

    Public Property DocumentID() As Integer
        Get
            Return _DocumentID
        End Get
        Set(ByVal Value As Integer)
            _DocumentID = Value
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property

    Public Property RunDate() As DateTime
        Get
            Return _RunDate
        End Get
        Set(ByVal Value As DateTime)
            _RunDate = Value
        End Set
    End Property


#End Region

#Region "Constructor"


    Public Sub New()
    End Sub


    Public Sub New(ByVal ID As Integer, _
                ByVal documentID As Integer, _
                ByVal userID As Integer, _
                ByVal runDate As Date)


        MyBase.ID = ID
        Me.DocumentID = documentID
        Me.UserID = userID
        Me.RunDate = runDate

    End Sub

#End Region

#Region "Populate Objects"

    Private Shared Function GetDocumentUsageFromDocumentUsageDetails(ByVal record As DAL.DocumentUsageDetails) As DocumentUsage

        If (IsNothing(record)) Then
            Return Nothing
        End If

        Return New DocumentUsage(
                record.ID,
                    record.DocumentID,
                    record.UserID,
                    record.RunDate)

    End Function

    Private Shared Function GetDocumentUsageListFromDocumentUsageDetailsList(ByVal recordset As List(Of DAL.DocumentUsageDetails)) As List(Of DocumentUsage)

        Dim list As List(Of DocumentUsage) = New List(Of DocumentUsage)

        For Each item As DAL.DocumentUsageDetails In recordset
            list.Add(GetDocumentUsageFromDocumentUsageDetails(item))
        Next

        Return list

    End Function


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Insert document usage.
    ''' </summary>
    ''' <param name="documentID">ID of document</param>
    ''' <param name="userID">User ID</param>
    ''' <param name="runDate">Date document was run</param>
    ''' <returns>New ID for document usage.</returns>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertDocumentUsage(ByVal documentID As Integer, _
                ByVal userID As Integer, _
                ByVal runDate As Date) As Integer

        ' ID 0 marks a new row; the ID the data layer returns is passed back to the caller.
        Dim details As DAL.DocumentUsageDetails = New DAL.DocumentUsageDetails( _
            0, documentID, userID, runDate)

        Return SiteProvider.GeneralData.InsertDocumentUsage(details)

    End Function

    ''' <summary>
    ''' Gets total number of times document was run
    ''' </summary>
    ''' <param name="documentID">Document ID of document.</param>
    Public Shared Function GetTotalDocumentRuns(ByVal documentID As Integer) As Integer

        Return SiteProvider.GeneralData.GetTotalDocumentRuns(documentID)

    End Function

    ''' <summary>
    ''' Gets the last date document was run
    ''' </summary>
    ''' <param name="documentID">Document ID</param>
    Public Shared Function GetLastDateRun(ByVal documentID As Integer) As Date

        Return SiteProvider.GeneralData.GetLastDateRun(documentID)

    End Function

    ''' <summary>
    ''' Gets list of documents users have most recently ran.
    ''' </summary>
    ''' <param name="documentID">Document ID. Send 0 for all documents.</param>
    Public Shared Function GetLastRunList(ByVal documentID As Integer, Optional userID As Integer = 0) As DataSet
        ' Stays 0 when userID is 0 or less, or when the user holds no administrator role.
        ' Otherwise it takes the ID of the first administrator role found.
        Dim adminRoleID As Integer = 0

        If userID > 0 Then
            Dim roles As List(Of SecurityRole) = SecurityRole.GetAssignedRoles(userID)
            For Each role In roles
                If role.IsAdministrator Then
                    adminRoleID = role.ID
                    Exit For
                End If
            Next
        End If

        ' First query uses the admin role ID found above.
        Dim ds = SiteProvider.GeneralData.GetLastRunList(documentID, userID, adminRoleID)

        ' For a user with an administrator role, the same list is fetched again with admin role
        ' ID 0, and its rows are appended to the first table. Example: 3 rows plus 2 rows gives
        ' 5 rows, with no de-duplication.
        If userID > 0 AndAlso adminRoleID > 0 Then
            adminRoleID = 0
            Dim dt = SiteProvider.GeneralData.GetLastRunList(documentID, userID, adminRoleID).Tables(0)
            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    ' The row is created from the first table, so its schema applies. Only
                    ' columns 0 to 3 are copied, and both results need at least four columns
                    ' in matching order.
                    Dim drLastRun As DataRow = ds.Tables(0).NewRow
                    drLastRun(0) = dr(0)
                    drLastRun(1) = dr(1)
                    drLastRun(2) = dr(2)
                    drLastRun(3) = dr(3)
                    ds.Tables(0).Rows.Add(drLastRun)
                Next
            End If
        End If

        Return ds

    End Function

    ''' <summary>
    ''' Gets list of users for this document.
    ''' </summary>
    ''' <param name="documentID">Document ID.</param>
    Public Shared Function GetDocumentUserList(ByVal documentID As Integer, Optional userID As Integer = 0) As DataSet
        ' Same admin role lookup as GetLastRunList: 0 unless the user holds an administrator
        ' role.
        Dim adminRoleID As Integer = 0
        If userID > 0 Then
            Dim roles As List(Of SecurityRole) = SecurityRole.GetAssignedRoles(userID)
            For Each role In roles
                If role.IsAdministrator Then
                    adminRoleID = role.ID
                    Exit For
                End If
            Next
        End If

        Dim ds = SiteProvider.GeneralData.GetDocumentUserList(documentID, userID, adminRoleID)

        ' As in GetLastRunList, rows from the query with admin role ID 0 are appended
        ' unchanged to the first result.
        If userID > 0 AndAlso adminRoleID > 0 Then
            adminRoleID = 0
            Dim dt = SiteProvider.GeneralData.GetDocumentUserList(documentID, userID, adminRoleID).Tables(0)
            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    Dim drUser As DataRow = ds.Tables(0).NewRow
                    drUser(0) = dr(0)
                    drUser(1) = dr(1)
                    drUser(2) = dr(2)
                    drUser(3) = dr(3)
                    ds.Tables(0).Rows.Add(drUser)
                Next
            End If
        End If

        Return ds

    End Function

    ''' <summary>
    ''' Gets list of documents a user has ran.
    ''' </summary>
    ''' <param name="userID">User ID</param>
    Public Shared Function GetDocumentsByUser(ByVal userID As Integer) As DataSet

        ' The log is written only when tracing is on, and it is closed right after the single
        ' entry.
        If Common.Utilities.IsTraceLogOn Then
            Dim objLog As Common.Log = New Common.Log()
            objLog.WriteComment("GetDocumentsByUser - UserID " & userID)
            objLog.Close()
        End If

        Return SiteProvider.GeneralData.GetDocumentsByUser(userID)

    End Function

    ''' <summary>
    ''' Gets list of documents a user has ran.
    ''' </summary>
    ''' <param name="userID">User ID</param>
    Public Shared Function GetLastDocumentsRun(ByVal userID As Integer) As DataSet

        If Common.Utilities.IsTraceLogOn Then
            Dim objLog As Common.Log = New Common.Log()
            objLog.WriteComment("GetLastDocumentsRun - UserID " & userID)
            objLog.Close()
        End If

        Return SiteProvider.GeneralData.GetLastDocumentsRun(userID)

    End Function

    ''' <summary>
    ''' Gets number of times documents where ran.
    ''' </summary>
    Public Shared Function GetDocumentsRunToday() As Integer

        Return SiteProvider.GeneralData.GetDocumentsRunToday()

    End Function

    ''' <summary>
    ''' Gets top accessed documents
    ''' </summary>
    Public Shared Function GetTopDocuments(ByVal userID As Integer) As DataSet

        Return SiteProvider.GeneralData.GetTopDocuments(userID)

    End Function


    ''' <summary>
    ''' Delete document usage by document ID.
    ''' </summary>
    ''' <param name="documentID">ID of document</param>
    ''' <returns>Boolean.</returns>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteDocumentUsageByDocID(ByVal documentID As Integer) As Boolean

        Dim retVal As Boolean = SiteProvider.GeneralData.DeleteDocumentUsageByDocID(documentID)

        PurgeCacheItems("dynamicParameter")

        Return retVal

    End Function


#End Region

End Class

#End Region
