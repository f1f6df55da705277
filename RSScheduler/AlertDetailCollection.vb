' Keeps the AlertDetail objects of one job in a Hashtable keyed by AlertDetailId, and all of them
' share the table column passed to the constructor. GetFromDB reads the job's AlertDetail rows
' through SQLHelper and hands each row to Add, which builds and stores the AlertDetail.
' Enumerating returns the stored objects in Hashtable order, which need not follow the query's
' ORDER BY.
Imports System.Data.OleDb
Imports System.Collections

Public Class AlertDetailCollection
    Implements ICollection


    ' Private alerts list with a specific type
    Private m_Alerts As New Hashtable
    ''' <summary>
    ''' Rows read by GetFromDB carry no column, so every AlertDetail made by Add takes this value.
    ''' </summary>
    Private m_AlertTableColumn As String

#Region " Properties "

    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return m_Alerts.Count
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return m_Alerts.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return m_Alerts.SyncRoot
        End Get
    End Property

#End Region

#Region " Constructor "

    Public Sub New(ByVal AlertTableColumn As String)
        m_AlertTableColumn = AlertTableColumn
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Always throws, so callers must enumerate rather than copy to an array.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_Alerts.Values.GetEnumerator
    End Function

    Default Public ReadOnly Property AlertDetail(ByVal AlertDetailId As Integer) As AlertDetail
        Get
            ' An unknown id returns Nothing rather than throwing.
            Return CType(m_Alerts(AlertDetailId), AlertDetail)
        End Get
    End Property

    Public Sub Add(ByVal JobId As Integer, _
                    ByVal AlertDetailId As Integer, _
                    ByVal AlertOperator As String, _
                    ByVal SelectionValue As String, _
                    ByVal ReceiverEmail As String)

        Dim AlertDetail As AlertDetail

        AlertDetail = New AlertDetail(AlertDetailId, JobId, m_AlertTableColumn, AlertOperator, SelectionValue, ReceiverEmail)
        ' Adding an id that is already present makes Hashtable.Add throw an ArgumentException.
        m_Alerts.Add(AlertDetail.AlertDetailId, AlertDetail)

    End Sub

    Public Sub GetFromDB(ByVal JobId As Integer)


        Dim dr As OleDbDataReader
        Dim SQL As String

        SQL = "SELECT * FROM AlertDetail WHERE JobID = " & CType(JobId, String) & " ORDER BY AlertDetailID"
        dr = SQLHelper.GetDataReader(SQL)

        Try
            While dr.Read
                Add(dr.GetInt32(dr.GetOrdinal("JobID")), dr.GetInt32(dr.GetOrdinal("AlertDetailID")), dr("Operator").ToString(), dr("SelectionValue").ToString(), dr("ReceiverEmail").ToString())
            End While
        Finally
            ' Runs even if reading or Add throws, so the reader is also closed when a duplicate id
            ' stops the loop.
            dr.Close()
        End Try

    End Sub

#End Region

End Class
