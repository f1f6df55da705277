' Lists the database fields a Crystal Report uses, as strings in the form {Table.Field}, and
' exposes them through ICollection and enumeration. The Document constructor loads the report from
' its file path, walks every table and every field of each table, and adds one string per field.
' When trace logging is on, the report being opened is logged first. The parameterless constructor
' leaves the collection empty.
Imports System.Web

Imports System.Data.SqlClient


Imports FenreNix
Imports Dorveno.RSCommon


Public Class CrystalReportColumnCollection
    Implements System.Collections.ICollection

    ''' <summary>
    ''' One string per database field, in table order and then field order. Columns returns this
    ''' same list, so changes made through it show in Count and in enumeration.
    ''' </summary>
    Private m_Columns As New ArrayList

    Public ReadOnly Property Columns() As ArrayList
        Get
            Return m_Columns
        End Get
    End Property

    ' Implements The ICollection Interface (partial)
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return m_Columns.Count
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return m_Columns.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return m_Columns.SyncRoot
        End Get
    End Property

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Errors while loading or reading are logged and not rethrown, so the collection keeps
    ''' whatever fields were added before the failure, possibly none.
    ''' </summary>
    Public Sub New(ByVal Report As Document)
        Me.New()

        Dim oDoc As New CrystalDecisions.CrystalReports.Engine.ReportDocument

        Try

            If IsTraceLogOn() Then
                Dim oLog = New EVSATOLog
                oLog.WriteEntry("CrystalReportColumnCollection.New(Report)", "Open Crystal Report", Report.FilePath)
                oLog.Close()
            End If

            oDoc.Load(Report.FilePath, CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)

            Dim oTable As CrystalDecisions.CrystalReports.Engine.Table
            Dim oField As CrystalDecisions.CrystalReports.Engine.DatabaseFieldDefinition
            For Each oTable In oDoc.Database.Tables
                For Each oField In oTable.Fields
                    ' For example, field Id of table Orders is stored as "{Orders.Id}".
                    m_Columns.Add("{" & oField.TableName & "." & oField.Name & "}")
                Next
            Next

        Catch ex As Exception
            Dim oLog = New EVSATOLog
            oLog.WriteEntry("CrystalReportColumnCollection.New(Report)", "Error", Report.FilePath)
            oLog.WriteEntry("CrystalReportColumnCollection.New(Report)", "Exception", ex.Message)
            oLog.WriteEntry("CrystalReportColumnCollection.New(Report)", "StackTrace", ex.StackTrace)
            oLog.Close()
        Finally
            ' This runs after success and after failure, so the loaded report is always closed and
            ' disposed.
            If oDoc IsNot Nothing Then
                oDoc.Close()
                oDoc.Dispose()
            End If
            GC.Collect()
        End Try

    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.ICollection.GetEnumerator
        Return m_Columns.GetEnumerator
    End Function

End Class
