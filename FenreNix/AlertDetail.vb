Imports System.ComponentModel

''' <summary>
''' One alert of an alert job: the value that selects the report rows and who receives them.
''' </summary>
<DataObjectAttribute()>
Public Class AlertDetail
    Inherits RSBase

#Region "Properties"
    Public Property JobID() As Integer
    Public Property SelectionValue() As String
    Public Property ReceiverEmail() As String
    Public Property AlertOperator() As String
#End Region

#Region "Populate Objects"

    ''' <summary>
    ''' Copies one data-layer record into a new AlertDetail, field by field. A Nothing record gives
    ''' Nothing, so the list built below holds a Nothing entry for any Nothing the provider yields.
    ''' </summary>
    Private Shared Function GetAlertDetailFromAlertDetails(ByVal record As DAL.AlertDetails) As AlertDetail
        If (IsNothing(record)) Then
            Return Nothing
        End If

        Dim info As New AlertDetail
        ' ID is not declared in this class, so it comes from the RSBase base class.
        info.ID = record.ID
        info.JobID = record.JobID
        info.SelectionValue = record.SelectionValue
        info.ReceiverEmail = record.ReceiverEmail
        info.AlertOperator = record.AlertOperator
        Return info
    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' These attributes let design-time data binding, such as ObjectDataSource, find the shared
    ''' methods. True marks the default method for each kind of operation.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select, True)>
    Public Shared Function GetAlertDetailsByJobID(ByVal jobID As Integer) As List(Of AlertDetail)
        Dim list As New List(Of AlertDetail)
        For Each record As DAL.AlertDetails In SiteProvider.GeneralData.GetAlertDetailsByJobID(jobID)
            list.Add(GetAlertDetailFromAlertDetails(record))
        Next
        Return list
    End Function

    <DataObjectMethodAttribute(DataObjectMethodType.Insert, True)>
    Public Shared Function InsertAlertDetail(ByVal jobID As Integer, ByVal selectionValue As String, ByVal receiverEmail As String, ByVal alertOperator As String) As Integer
        ' The record ID is fixed at 0 for an insert. The Integer result is passed back from the
        ' provider unchanged.
        Return SiteProvider.GeneralData.InsertAlertDetail(New DAL.AlertDetails(0, jobID, selectionValue, receiverEmail, alertOperator))
    End Function

    <DataObjectMethodAttribute(DataObjectMethodType.Update, True)>
    Public Shared Function UpdateAlertDetail(ByVal ID As Integer, ByVal jobID As Integer, ByVal selectionValue As String, ByVal receiverEmail As String, ByVal alertOperator As String) As Boolean
        ' The fields go in the same order as in the insert, but here the caller's ID picks which
        ' row to update.
        Return SiteProvider.GeneralData.UpdateAlertDetail(New DAL.AlertDetails(ID, jobID, selectionValue, receiverEmail, alertOperator))
    End Function

    <DataObjectMethodAttribute(DataObjectMethodType.Delete, True)>
    Public Shared Function DeleteAlertDetail(ByVal ID As Integer) As Boolean
        Return SiteProvider.GeneralData.DeleteAlertDetailByID(ID)
    End Function

    ''' <summary>
    ''' False keeps DeleteAlertDetail as the default delete. This method removes every alert detail
    ''' of the job at once.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Delete, False)>
    Public Shared Function DeleteAlertDetailByJobID(ByVal jobID As Integer) As Boolean
        Return SiteProvider.GeneralData.DeleteAlertDetailByJobID(jobID)
    End Function

#End Region

End Class
