Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports JalnoNix


''' <summary>
''' This class contains the information about a document option
''' </summary>
#Region "Class: DocumentOption"
''' <summary>
''' Stored report option, one description and value pair per row tied to a report. The attribute
''' exposes the class to data source controls, and ID comes from RSBase.
''' </summary>
<DataObjectAttribute()>
Public Class DocumentOption
    Inherits RSBase
#Region "Member Variables"

    Private _ReportID As Integer
    ''' <summary>
    ''' Both strings start empty rather than Nothing, so an object built with the empty
    ''' constructor never returns Nothing from these properties.
    ''' </summary>
    Private _OptionDescription As String = ""
    Private _OptionValue As String = ""

#End Region


#Region "Properties"
    ''' <summary>
    ''' Gets or sets the report ID.
    ''' </summary>
    ''' <value>The report ID.</value>
    Public Property ReportID() As Integer
        Get
            Return _ReportID
        End Get
        Set(ByVal Value As Integer)
            _ReportID = Value
        End Set
    End Property

    Public Property OptionDescription() As String
        Get
            Return _OptionDescription
        End Get
        Set(ByVal Value As String)
            _OptionDescription = Value
        End Set
    End Property

    Public Property OptionValue() As String
        Get
            Return _OptionValue
        End Get
        Set(ByVal Value As String)
            _OptionValue = Value
        End Set
    End Property

#End Region


#Region "Constructor"


    Public Sub New()
    End Sub


    ''' <summary>
    ''' reportOptionID is stored in the inherited ID, not in a separate field.
    ''' </summary>
    Public Sub New(
                ByVal reportOptionID As Integer,
                ByVal reportID As Integer,
                ByVal optionDescription As String,
                ByVal optionValue As String
                )

        MyBase.ID = reportOptionID
        Me.ReportID = reportID
        Me.OptionDescription = optionDescription
        Me.OptionValue = optionValue
    End Sub

#End Region

#Region "Populate Objects"

    ''' <summary>
    ''' A missing record gives Nothing instead of an exception, so lookups of unknown IDs return
    ''' Nothing to the caller.
    ''' </summary>
    Private Shared Function GetDocumentOptionFromDocumentOptionDetails(ByVal record As DAL.DocumentOptionDetails) As DocumentOption

        If (IsNothing(record)) Then
            Return Nothing
        End If

        Return New DocumentOption(
            record.ID,
            record.ReportID,
            record.OptionDescription,
            record.OptionValue
            )

    End Function

    ''' <summary>
    ''' recordset must not be Nothing, because For Each over Nothing throws. An entry that is
    ''' Nothing stays in the result as a Nothing item.
    ''' </summary>
    Private Shared Function GetDocumentOptionListFromDocumentOptionDetailsList(ByVal recordset As List(Of DAL.DocumentOptionDetails)) As List(Of DocumentOption)

        Dim list As List(Of DocumentOption) = New List(Of DocumentOption)

        For Each item As DAL.DocumentOptionDetails In recordset
            list.Add(GetDocumentOptionFromDocumentOptionDetails(item))
        Next

        Return list

    End Function

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Gets the option by ID.
    ''' </summary>
    ''' <param name="reportOptionID">The report option ID.</param>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Select, True)>
    Public Shared Function GetOptionByID(ByVal reportOptionID As Integer) As DocumentOption

        ' Example: option 42 is cached under "documentOption_ID42".
        Dim key As String = "documentOption_ID" & reportOptionID.ToString()

        ' The cache is read only when caching is enabled. A cached Nothing counts as a miss,
        ' so an unknown ID is queried again on every call.
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(key)) Then
            Return CType(Cache(key), DocumentOption)
        End If

        Dim info As DocumentOption = GetDocumentOptionFromDocumentOptionDetails(SiteProvider.GeneralData.GetReportOptionByID(reportOptionID))

        CacheData(key, info)

        Return info

    End Function

    ''' <summary>
    ''' Gets the option by report ID.
    ''' </summary>
    ''' <param name="reportID">The report ID.</param>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Select, True)>
    Public Shared Function GetOptionByReportID(ByVal reportID As Integer) As List(Of DocumentOption)

        ' Example: report 7 is cached under "documentOption_ReportID7". This key is also the
        ' start of every key built by GetOptionValueByReportIDAndDescription for the same
        ' report.
        Dim key As String = "documentOption_ReportID" & reportID.ToString()

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(key)) Then
            Return CType(Cache(key), Generic.List(Of DocumentOption))
        End If

        Dim info As List(Of DocumentOption) = GetDocumentOptionListFromDocumentOptionDetailsList(SiteProvider.GeneralData.GetReportOptionsByReportID(reportID))

        CacheData(key, info)

        Return info

    End Function

    ''' <summary>
    ''' Gets the option value by report ID and description.
    ''' </summary>
    ''' <param name="reportID">The report ID.</param>
    ''' <param name="optionDescription">The option description.</param>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Select, True)>
    Public Shared Function GetOptionValueByReportIDAndDescription(ByVal reportID As Integer,
        ByVal optionDescription As String) As String

        ' The description is appended with no separator. Example: report 7 and "Format" give
        ' "documentOption_ReportID7Format".
        Dim key As String = "documentOption_ReportID" & reportID.ToString() & optionDescription

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(key)) Then
            ' The cached object is converted back with ToString, so only string values
            ' round-trip through this key.
            Return Cache(key).ToString
        End If

        Dim info As String = SiteProvider.GeneralData.GetReportOptionValueByReportIDAndDescription(reportID, optionDescription)

        CacheData(key, info)

        Return info

    End Function
    ''' <summary>
    ''' Inserts the document option.
    ''' </summary>
    ''' <param name="reportID">The report ID.</param>
    ''' <param name="optionDescription">The option description.</param>
    ''' <param name="optionValue">The option value.</param>
    Public Shared Function InsertDocumentOption(
                ByVal reportID As Integer,
                ByVal optionDescription As String,
                ByVal optionValue As String
                ) As Integer

        ' No ID is given; the insert returns the new ID.
        Dim details As DAL.DocumentOptionDetails = New DAL.DocumentOptionDetails(
            reportID,
            optionDescription,
            optionValue
            )

        Dim retval As Integer = SiteProvider.GeneralData.InsertReportOption(details)

        ' Drops the cached option list of this report so the next GetOptionByReportID reads
        ' the new row.
        PurgeCacheItems("documentOption_ReportID" & reportID.ToString())

        Return retval

    End Function

    ''' <summary>
    ''' Deletes document option by report ID and description.
    ''' </summary>
    ''' <param name="reportID">The report ID.</param>
    ''' <param name="optionDescription">The option description.</param>
    Public Shared Function DeleteDocumentOptionByReportIDAndDescription(ByVal reportID As Integer, ByVal optionDescription As String) As Boolean

        Dim retVal As Boolean = SiteProvider.GeneralData.DeleteReportOptionByReportIDAndDescription(reportID, optionDescription)

        ' The report's key starts every value key of the report too, so its cached option list
        ' and its cached values are dropped together.
        PurgeCacheItems("documentOption_ReportID" & reportID.ToString())

        Return retVal

    End Function


    ''' <summary>
    ''' Deletes document option by report ID.
    ''' </summary>
    ''' <param name="reportID">The report ID.</param>
    Public Shared Function DeleteDocumentOptionByReportID(ByVal reportID As Integer) As Boolean

        ' The report ID is passed to the data layer as the document ID.
        Dim retVal As Boolean = SiteProvider.GeneralData.DeleteReportOptionByDocID(reportID)

        PurgeCacheItems("documentOption_ReportID" & reportID.ToString())

        Return retVal

    End Function


#End Region

End Class

#End Region
