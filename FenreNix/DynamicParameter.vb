' Wraps a report's dynamic parameter, with its lookup SQL and its data connection, and converts
' between the data layer's DynamicParameterDetails records and these objects. Reads go through
' SiteProvider.GeneralData and are turned into objects by the two populate helpers. The by-ID and
' by-report reads are kept in the shared cache under keys that begin with "dynamicParameter". Each
' insert, update and delete passes that same prefix to PurgeCacheItems after writing, so later
' cached reads are fetched again. Connection details are not stored on the object but are looked
' up from ConnectionID whenever they are read.
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports JalnoNix

#Region "Class: DynamicParameter"

<DataObjectAttribute()>
Public Class DynamicParameter
    Inherits RSBase
#Region "Member Variables"

    Private _ReportID As Integer
    ''' <summary>
    ''' Key handed to DataConnection to get the connect string and provider type exposed below.
    ''' </summary>
    Private _ConnectionID As Integer
    ''' <summary>
    ''' These string fields have no initial value, so they are Nothing until a constructor or setter
    ''' fills them.
    ''' </summary>
    Private _ParameterName As String
    Private _LookupSQL As String

#End Region

#Region "Properties"

    Public Property ReportID() As Integer
        Get
            Return _ReportID
        End Get
        Set(ByVal Value As Integer)
            _ReportID = Value
        End Set
    End Property

    Public Property ConnectionID() As Integer
        Get
            Return _ConnectionID
        End Get
        Set(ByVal Value As Integer)
            _ConnectionID = Value
        End Set
    End Property

    Public Property ParameterName() As String
        Get
            Return _ParameterName
        End Get
        Set(ByVal Value As String)
            _ParameterName = Value
        End Set
    End Property

    Public Property LookupSQL() As String
        Get
            Return _LookupSQL
        End Get
        Set(ByVal Value As String)
            _LookupSQL = Value
        End Set
    End Property

    ''' <summary>
    ''' Built on every read from the current ConnectionID, so changing ConnectionID changes the
    ''' result at once; the object keeps no copy.
    ''' </summary>
    Public ReadOnly Property ConnectString() As String
        Get
            Return DataConnection.BuildConnectString(Me.ConnectionID)
        End Get
    End Property


    Public ReadOnly Property ProviderType() As String
        Get
            Return DataConnection.GetProviderType(Me.ConnectionID)
        End Get
    End Property

    ''' <summary>
    ''' Example: ID 7 and ReportID 3 give "EditDynamicParameter.aspx?ParameterId=7&amp;ReportId=3".
    ''' </summary>
    Public ReadOnly Property EditHref() As String
        Get
            Return "EditDynamicParameter.aspx?ParameterId=" & Me.ID & "&ReportId=" & Me.ReportID
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Sets the inherited ID from parameterID; the populate helper passes the record's fields in
    ''' this same order.
    ''' </summary>
    Public Sub New(ByVal parameterID As Integer, ByVal reportID As Integer, ByVal connectionID As Integer, _
                ByVal parameterName As String, ByVal lookupSQL As String)

        MyBase.ID = parameterID
        Me.ReportID = reportID
        Me.ConnectionID = connectionID
        Me.ParameterName = parameterName
        Me.LookupSQL = lookupSQL

    End Sub

#End Region

#Region "Populate Objects"

    ''' <summary>
    ''' A Nothing record yields Nothing rather than an empty object, and the lookup methods return
    ''' that to their callers.
    ''' </summary>
    Private Shared Function GetDynamicParameterFromDynamicParameterDetails(ByVal record As DAL.DynamicParameterDetails) As DynamicParameter

        If (IsNothing(record)) Then
            Return Nothing
        End If

        Return New DynamicParameter(record.ID, record.ReportID, record.ConnectionID, record.ParameterName, record.LookupSQL)

    End Function

    ''' <summary>
    ''' Maps each record, in order, to one object; an empty list gives an empty list, and a Nothing
    ''' list throws at the For Each.
    ''' </summary>
    Private Shared Function GetDynamicParameterListFromDynamicParameterDetailsList(ByVal recordset As List(Of DynamicParameterDetails)) As List(Of DynamicParameter)

        Dim List As List(Of DynamicParameter) = New List(Of DynamicParameter)

        For Each item As DynamicParameterDetails In recordset
            List.Add(GetDynamicParameterFromDynamicParameterDetails(item))
        Next

        Return List

    End Function

    ''' <summary>
    ''' Gets the DynamicParameter object based on report ID and parameter name.
    ''' </summary>
    ''' <param name="reportID">The report ID.</param>
    ''' <param name="parameterName">The parameter name.</param>
    ''' <returns>The DynamicParameter</returns>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Select, True)> _
    Public Shared Function GetDynamicParameterByReportIDAndParameterName(ByVal reportID As Integer, ByVal parameterName As String) As DynamicParameter

        ' Not cached: each call reads from the data layer, so it always reflects the current
        ' stored row.
        Return GetDynamicParameterFromDynamicParameterDetails(SiteProvider.GeneralData.GetDynameParameterByReportIDAndParameterName(reportID, parameterName))

    End Function


    ''' <summary>
    ''' Gets the DynamicParameter object based on ID.
    ''' </summary>
    ''' <param name="parameterID">The ID of the DynamicParameter.</param>
    ''' <returns>The DynamicParameter</returns>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Select, False)> _
    Public Shared Function GetDynamicParameterByID(ByVal parameterID As Integer) As DynamicParameter

        ' Example: parameter 42 gives the key "dynamicParameter_ParameterID42".
        Dim key As String = "dynamicParameter_ParameterID" & parameterID.ToString()

        ' A cached Nothing counts as a miss, so an ID whose lookup gives Nothing goes to the data
        ' layer on every call.
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(key)) Then
            Return CType(Cache(key), DynamicParameter)
        End If

        Dim info As DynamicParameter = GetDynamicParameterFromDynamicParameterDetails(SiteProvider.GeneralData.GetDynameParameterByID(parameterID))

        CacheData(key, info)

        Return info

    End Function

    ''' <summary>
    ''' Gets the list of arguments for given report.
    ''' </summary>
    ''' <param name="reportID">The report ID.</param>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Select, False)> _
    Public Shared Function GetDynamicParametersByReportID(ByVal reportID As Integer) As List(Of DynamicParameter)

        ' Example: report 5 gives "dynamicParameter_ReportID5", which shares the
        ' "dynamicParameter" prefix used by the purges below.
        Dim key As String = "dynamicParameter_ReportID" & reportID.ToString()

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(key)) Then
            Return CType(Cache(key), List(Of DynamicParameter))
        End If

        Dim info As List(Of DynamicParameter) = GetDynamicParameterListFromDynamicParameterDetailsList( _
        SiteProvider.GeneralData.GetDynamicParametersByReportID(reportID))

        CacheData(key, info)

        Return info

    End Function

    ''' <summary>
    ''' Inserts a new DynamicParameter object.
    ''' </summary>
    ''' <param name="dynamicParameter">The new DynamicParameter object.</param>
    ''' <returns>ID of new DynamicParameter</returns>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertDynamicParameter(ByVal dynamicParameter As DynamicParameter) As Integer

        ' ID 0 marks a new row; the new ID comes back only as the return value and is not written
        ' to the object passed in.
        Dim details As DAL.DynamicParameterDetails = New DAL.DynamicParameterDetails( _
            0, dynamicParameter.ReportID, dynamicParameter.ConnectionID, dynamicParameter.ParameterName, dynamicParameter.LookupSQL)

        Dim retVal As Integer = SiteProvider.GeneralData.InsertDynamicParameter(details)

        ' Runs after the write, so the next by-ID or by-report read fetches again; this prefix
        ' begins both key forms built above.
        PurgeCacheItems("dynamicParameter")

        Return retVal

    End Function

    ''' <summary>
    ''' Updates a DynamicParameter object.
    ''' </summary>
    ''' <param name="dynamicParameter">The DynamicParameter to be updated</param>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Update, True)> _
    Public Shared Function UpdateDynamicParameter(ByVal dynamicParameter As DynamicParameter) As Boolean

        ' The object's own ID selects the row to update, so it must hold an existing ID.
        Dim details As DAL.DynamicParameterDetails = New DAL.DynamicParameterDetails( _
             dynamicParameter.ID, dynamicParameter.ReportID, dynamicParameter.ConnectionID, dynamicParameter.ParameterName, dynamicParameter.LookupSQL)

        Dim retVal As Boolean = SiteProvider.GeneralData.UpdateDynamicParameter(details)

        PurgeCacheItems("dynamicParameter")

        Return retVal

    End Function


    ''' <summary>
    ''' Deletes a DynamicParameter by ID.
    ''' </summary>
    ''' <param name="ID">The ID.</param>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteDynamicParameterByID(ByVal ID As Integer) As Boolean

        ' The data layer's result is returned unchanged after the cache purge.
        Dim retVal As Boolean = SiteProvider.GeneralData.DeleteDynamicParameterByID(ID)

        PurgeCacheItems("dynamicParameter")

        Return retVal

    End Function

#End Region

End Class

#End Region
