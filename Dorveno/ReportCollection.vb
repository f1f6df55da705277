' Keeps Report objects in an ArrayList and exposes them through ICollection and IEnumerable for
' counting and looping. GetFromDbByFolder appends one Report per Reports row of a folder.
' GetCrystalProperties can overwrite a report's Title and Description with the summary information
' stored in its report file.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Collections

Public Class ReportCollection
    Implements ICollection
    Implements IEnumerable

    Private m_ReportList As ArrayList

#Region " Class Properties and Enums "

    Public Enum GetBehavior
        FileSystemOnly = 0
        CrystalProperties = 1
    End Enum

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return m_ReportList.Count
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return m_ReportList.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return m_ReportList.SyncRoot
        End Get
    End Property

#End Region

#Region " Public Methods "

    Public Sub New()
        m_ReportList = New ArrayList
    End Sub

    ''' <summary>
    ''' Always throws, so any code that copies this collection through ICollection.CopyTo fails.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public Sub Add(ByVal MyReport As Report)
        m_ReportList.Add(MyReport)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_ReportList.GetEnumerator
    End Function

    ''' <summary>
    ''' Only a non-empty summary title or comment replaces the current value. A load failure is
    ''' logged and swallowed, leaving the report unchanged. The Finally closes and disposes the
    ''' document and forces a garbage collection whether or not loading succeeded.
    ''' </summary>
    Private Sub GetCrystalProperties(ByRef Report As Report)
        Dim oReportDoc As New ReportDocument()
        Try
            If Dorveno.RSCommon.IsTraceLogOn() Then
                Dim Log As New EVSATOLog

                Log.WriteEntry("ReportCollection.GetCrystalProperties(Report)", "OpenReport", Report.FilePath)
                Log.Close()
            End If

            oReportDoc.Load(Report.FilePath, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
            If oReportDoc.SummaryInfo.ReportTitle.Length > 0 Then
                Report.Title = oReportDoc.SummaryInfo.ReportTitle
            End If

            If oReportDoc.SummaryInfo.ReportComments.Length > 0 Then
                Report.Description = oReportDoc.SummaryInfo.ReportComments
            End If

        Catch ex As Exception
            Dim Log As New EVSATOLog

            Log.WriteEntry("ReportCollection.GetCrystalProperties(Report)", "OpenReportError", Report.FilePath)
            Log.WriteEntry("ReportCollection.GetCrystalProperties(Report)", "Exception", ex.Message)
            Log.WriteEntry("ReportCollection.GetCrystalProperties(Report)", "StackTrace", ex.StackTrace)
            Log.Close()
        Finally
            If oReportDoc IsNot Nothing Then
                oReportDoc.Close()
                oReportDoc.Dispose()
            End If
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' The list is not cleared first, so calling this twice adds the same reports again. Rows come
    ''' from Reports without the Folders join, so FolderName and ReportType stay empty, while the
    ''' constructor still computes FilePath. FolderID, ReportID, Active and ModifiedDate must not be
    ''' null.
    ''' </summary>
    Public Sub GetFromDbByFolder(ByVal FolderID As Integer)
        Dim Report As Report
        Dim SQL As String
        Dim dr As OleDbDataReader

        SQL = "SELECT Reports.* FROM Reports WHERE FolderID = " & FolderID
        dr = SQLHelper.GetDataReader(SQL)

        Try
            Do While dr.Read
                Report = New Report(dr("FileName").ToString, dr("Title").ToString, dr("Description").ToString, dr("FolderID"), dr("ReportID"), dr("Author").ToString, dr("AuthorContact").ToString, dr("Viewer").ToString, dr("Active"), dr("ModifiedBy").ToString, dr("ModifiedDate"))
                Me.Add(Report)
            Loop
        Finally
            dr.Close()
        End Try
    End Sub

#End Region
End Class
