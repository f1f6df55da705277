' Builds an in-memory table of one report's scheduled jobs, with ready-made links and display
' styles for a web page to bind to. The parameterless constructor only creates the empty Schedules
' table and a view over it. The DocumentID constructor then builds the query and fills that table.
' Each row gets an edit link. When the join finds a stored instance, the row also gets links that
' open the instance and its history; otherwise those links are hidden or empty.
Imports System.Text
Imports System.Web
Imports FenreNix


Public Class ScheduledDocumentsDataSet
    Private _DataSet As DataSet
    Private _ScheduleTable As DataTable
    ''' <summary>
    ''' Built over the Schedules table, so rows that GetFromDB adds later appear in it without
    ''' rebuilding the view.
    ''' </summary>
    Private _ScheduleDataView As DataView
    Private _SQL As String
    Private _SQL2 As String

#Region "Public Properties"

    Public ReadOnly Property ScheduledDataset() As DataSet
        Get
            Return _DataSet

        End Get

    End Property

    Public ReadOnly Property SchedulesDataView() As DataView
        Get
            Return _ScheduleDataView
        End Get

    End Property


#End Region

    Public Sub New()

        'Prepare a DataSet and 1 DataTable to hold Scheduled Jobs

        _DataSet = New DataSet("Schedules")
        ' The table name must match the name that GetFromDB and the view use to look it up.
        _ScheduleTable = _DataSet.Tables.Add("Schedules")

        With _ScheduleTable
            .Columns.Add("ReportID", System.Type.GetType("System.Int32"))
            .Columns.Add("JobID", System.Type.GetType("System.Int32"))
            .Columns.Add("Description", System.Type.GetType("System.String"))
            .Columns.Add("CurrentInstanceHref", System.Type.GetType("System.String"))
            .Columns.Add("CurrentInstanceHrefImage", System.Type.GetType("System.String"))
            .Columns.Add("CurrentInstanceDisplayStyle", System.Type.GetType("System.String"))
            .Columns.Add("HistoryHref", System.Type.GetType("System.String"))
            .Columns.Add("HistoryDisplayStyle", System.Type.GetType("System.String"))
            .Columns.Add("EditHref", System.Type.GetType("System.String"))
            .Columns.Add("DeleteHref", System.Type.GetType("System.String"))

        End With

        _ScheduleDataView = New DataView(_DataSet.Tables("Schedules"))

    End Sub

    Public Sub New(ByVal DocumentID As Integer)

        ' Runs first so that the table exists before GetFromDB adds rows to it.
        Me.New()

        BuildSQL(DocumentID)

        GetFromDB()

    End Sub

    Private Sub BuildSQL(ByVal DocumentID As Integer)
        'Get scheduled jobs from the db.  Left join with the JobToHistoryJoin table to find out if a scheduled instance exists

        _SQL = "SELECT ScheduleJobs.ReportID, ScheduleJobs.JobID, " & _
                "ScheduleJobs.JobDescription, JobToHistoryJoin.FileName, " & _
                "JobToHistoryJoin.FileType, JobToHistoryJoin.FolderID, " & _
                "ScheduleJobs.IsUnmanagedReport " & _
                "FROM ScheduleJobs LEFT JOIN " & _
                "JobToHistoryJoin ON ScheduleJobs.JobID = JobToHistoryJoin.JobID " & _
                "WHERE ScheduleJobs.ReportID = " & DocumentID

    End Sub

    Private Sub GetFromDB()
        Dim ReportID As Integer
        Dim JobID As Integer
        Dim FolderID As Integer
        Dim FileName As String
        Dim FileType As String
        Dim Description As String
        Dim r As IDataReader
        Dim row As DataRow
        Dim sDisplay As String

        r = GeneralSQL.GetDataReader(_SQL)

        ReportID = 0
        FolderID = 0
        JobID = 0
        Description = ""
        FileName = ""
        FileType = ""

        While r.Read

            row = _DataSet.Tables("Schedules").NewRow

            ReportID = CType(r.Item("ReportID"), Integer)

            JobID = CType(r.Item("JobID"), Integer)

            ' A NULL description is stored as an empty string.
            Description = CType(IIf(IsDBNull(r.Item("JobDescription")), "", r.Item("JobDescription").ToString), String)

            row.Item("ReportID") = ReportID
            row.Item("JobID") = JobID
            row.Item("Description") = Description



            ' For example, job 12 of report 5 gives "EditSchedule.aspx?JobId=12&nodeValue=D5".
            row.Item("EditHref") = "EditSchedule.aspx?JobId=" & JobID & "&nodeValue=D" & ReportID
            row.Item("DeleteHref") = ""

            ' The row is added before its link columns are set; later assignments to it still
            ' change the row in the table.
            _ScheduleTable.Rows.Add(row)

            ' A non-null FileName from the join means a stored instance exists for this job.
            If CType(IIf(IsDBNull(r.Item("FileName")), False, True), Boolean) Then

                ' Unmanaged reports still get their links, but the links are hidden with Display:
                ' none.
                If Convert.ToBoolean(r.Item("IsUnManagedReport")) Then
                    sDisplay = "Display: none;"
                Else
                    sDisplay = "Display: inline;"
                End If


                FileName = r.Item("FileName").ToString
                FileType = r.Item("FileType").ToString
                FolderID = CType(r.Item("FolderID"), Integer)

                row.Item("CurrentInstanceHref") = GetCurrentInstanceHref(FileName, FolderID, FileType, sDisplay, ReportID)
                row.Item("CurrentInstanceHrefImage") = GetCurrentInstanceHrefImage(FileName, FolderID, FileType, sDisplay, ReportID)
                row.Item("HistoryHref") = GetHistoryHref(JobID)
                row.Item("HistoryDisplayStyle") = sDisplay

            Else
                ' Without an instance, a hidden placeholder link is stored and the history link is
                ' left empty and hidden.
                row.Item("CurrentInstanceHref") = "<a href='#' class='Schedule' style='Display: none;'>Scheduled Instance</a>"
                row.Item("CurrentInstanceHrefImage") = ""
                row.Item("CurrentInstanceDisplayStyle") = "Display: none;"

                row.Item("HistoryHref") = ""
                row.Item("HistoryDisplayStyle") = "Display: none;"

            End If

        End While

        r.Close()

    End Sub


    ''' <summary>
    ''' The value ends up inside a single-quoted JavaScript string in a javascript: href.
    ''' JavaScriptStringEncode escapes it for the script, "%" becomes "%25" so that the URL decoding
    ''' the browser applies restores a literal percent sign ("50%.pdf" becomes "50%25.pdf"), and
    ''' HtmlAttributeEncode escapes it for the double-quoted attribute.
    ''' </summary>
    Private Shared Function EncodeScriptArgument(ByVal value As String) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value).Replace("%", "%25"))
    End Function

    ''' <summary>
    ''' Produces, for example, &lt;a href="javascript:openScheduleWindow('a.pdf', '3', 'PDF', '5')"
    ''' class="Schedule" style= 'Display: inline;'&gt;Last Scheduled Instance&lt;/a&gt;; the integer
    ''' arguments are appended without encoding.
    ''' </summary>
    Private Overloads Function GetCurrentInstanceHref(ByVal FileName As String, ByVal FolderID As Integer, ByVal FileType As String, ByVal Display As String, ByVal documentID As Integer) As String

        Dim sb As New StringBuilder

        sb.Append("<a href=""")
        sb.Append("javascript:openScheduleWindow('")
        sb.Append(EncodeScriptArgument(FileName))
        sb.Append("', '")
        sb.Append(FolderID)
        sb.Append("', '")
        sb.Append(EncodeScriptArgument(FileType))
        sb.Append("', '")
        sb.Append(documentID)
        sb.Append("')""")
        sb.Append(" class=""")
        sb.Append("Schedule""")
        sb.Append(" style= '")
        sb.Append(Display)
        sb.Append("'>Last Scheduled Instance</a>")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Produces the same script call as GetCurrentInstanceHref, but with the scheduleButton class
    ''' and the Run image as the link content.
    ''' </summary>
    Private Overloads Function GetCurrentInstanceHrefImage(ByVal FileName As String, ByVal FolderID As Integer, ByVal FileType As String, ByVal Display As String, ByVal documentID As Integer) As String

        Dim sb As New StringBuilder

        sb.Append("<a href=""")
        sb.Append("javascript:openScheduleWindow('")
        sb.Append(EncodeScriptArgument(FileName))
        sb.Append("', '")
        sb.Append(FolderID)
        sb.Append("', '")
        sb.Append(EncodeScriptArgument(FileType))
        sb.Append("', '")
        sb.Append(documentID)
        sb.Append("')""")
        sb.Append(" class=""")
        sb.Append("scheduleButton""")
        sb.Append(" style= '")
        sb.Append(Display)
        sb.Append("'><img src=""")
        sb.Append("Images/Run.gif""")
        sb.Append(" border=""")
        sb.Append("0""")
        sb.Append("></a>")

        sb.ToString()

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Loads the job again by ID to get its report's folder name and title; HttpUtility.UrlEncode
    ''' writes a space as "+", so folder "Sales Q1" becomes "Folder=Sales+Q1".
    ''' </summary>
    Private Function GetHistoryHref(ByVal jobID As Integer) As String
        Dim job As New FenreNix.ScheduleJob

        job = FenreNix.ScheduleJob.GetScheduleJobByID(jobID)

        ' The nodeValue suffix comes from the ReportID of the loaded job, not from the row being
        ' built.
        Return String.Format("ScheduleHistory.aspx?JobId={0}&Folder={1}&RptTitle={2}&nodeValue=D{3}", _
                             jobID, HttpUtility.UrlEncode(job.Report.Folder.FolderName), HttpUtility.UrlEncode(job.Report.Title), job.ReportID)

    End Function

End Class
