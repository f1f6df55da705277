' Holds a list of RestrictedReport objects read from the database and exposes it through
' ICollection for enumeration. GetAllFromDB picks one of two queries by user id and runs it
' through FenreNix.GeneralSQL.GetDataReader. LoadFromDataReader then turns each row into a
' RestrictedReport by way of Add. The list only grows, since nothing removes or clears items.
Imports System.Text

Public Class RestrictedReportCollection
    Implements ICollection


#Region " Member Variables "
    ''' <summary>
    ''' Backing list for every member; Count, IsSynchronized, SyncRoot and GetEnumerator all forward
    ''' to it.
    ''' </summary>
    Private m_RestrictedReportList As New ArrayList
#End Region
#Region " Properties "
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return m_RestrictedReportList.Count
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return m_RestrictedReportList.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return m_RestrictedReportList.SyncRoot
        End Get
    End Property

#End Region
#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub
#End Region
#Region " Collection Methods "

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        ' Always throws, so anything that relies on ICollection.CopyTo, such as copying the items
        ' into an array, fails on this type.
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Enumerates the ArrayList directly, so adding items while a For Each is running makes the
        ' enumerator throw.
        Return m_RestrictedReportList.GetEnumerator()
    End Function

    Public Sub GetAllFromDB(ByVal UserID As Integer)
        Dim sqlStr As New System.Text.StringBuilder
        ' A positive UserID limits results to restrictions in folders the user holds a role for,
        ' through FolderSecurity and UserRoles; zero or negative returns every restriction. A
        ' restriction comes back once per matching role link, so a user with two roles on the same
        ' folder gets each row twice.
        If UserID > 0 Then
            sqlStr.Append("SELECT RestrictedReports.*, Folders.FolderID, Folders.Folder, Users.[User], Reports.FileName ")
            sqlStr.Append("FROM ((Folders INNER JOIN ((RestrictedReports INNER JOIN Reports ON RestrictedReports.ReportID = Reports.ReportID) ")
            sqlStr.Append("INNER JOIN Users ON RestrictedReports.UserID = Users.UserID) ON Folders.FolderID = Reports.FolderID) ")
            sqlStr.Append("INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID) ")
            sqlStr.Append("INNER JOIN UserRoles ON FolderSecurity.RoleID = UserRoles.RoleID ")
            sqlStr.Append("WHERE UserRoles.UserID = ")
            sqlStr.Append(UserID)
            ' Both branches sort by folder name, then user login, then file name.
            sqlStr.Append(" ORDER BY Folders.Folder, Users.[User], Reports.FileName")
        Else
            sqlStr.Append("SELECT RestrictedReports.*, Folders.FolderID, Folders.Folder, Users.[User], Reports.FileName ")
            sqlStr.Append("FROM (Folders INNER JOIN (RestrictedReports INNER JOIN ")
            sqlStr.Append("Reports ON RestrictedReports.ReportID = Reports.ReportID) ")
            sqlStr.Append("ON Folders.FolderID = Reports.FolderID) INNER JOIN Users ON RestrictedReports.UserID = Users.UserID ")
            sqlStr.Append("ORDER BY Folders.Folder, Users.[User], Reports.FileName")
        End If
        Dim dr As IDataReader = FenreNix.GeneralSQL.GetDataReader(sqlStr.ToString)
        Try
            ' Rows are appended to whatever the list already holds, so calling this twice doubles
            ' the entries.
            LoadFromDataReader(dr)
        Finally
            dr.Close()
        End Try
    End Sub

    Public Sub Add(ByVal RestrictedId As Integer, _
                    ByVal FolderId As Integer, _
                    ByVal FolderName As String, _
                    ByVal UserId As Integer, _
                    ByVal UserLogin As String, _
                    ByVal ReportId As Integer, _
                    ByVal Report As String, _
                    ByVal EnablePrinting As Boolean, _
                    ByVal EnableExport As Boolean)
        ' Uses the full constructor, so items made here have AreRecordsFound False.
        Dim RestrictedReportObj As New RestrictedReport(RestrictedId, _
                                                        FolderId, _
                                                        FolderName, _
                                                        UserId, _
                                                        UserLogin, _
                                                        ReportId, _
                                                        Report, _
                                                        EnablePrinting, _
                                                        EnableExport)
        m_RestrictedReportList.Add(RestrictedReportObj)
    End Sub

    ''' <summary>
    ''' Reads every row in order and adds one object per row. A NULL in any column read here makes
    ''' its CStr, CInt or CBool conversion throw and stops the load, and rows already read stay in
    ''' the list.
    ''' </summary>
    Private Sub LoadFromDataReader(ByVal DataReader As IDataReader)
        Do While DataReader.Read
            Dim RestrictedId As Integer = CInt(DataReader("RestrictedID"))
            Dim FolderId As Integer = CInt(DataReader("FolderID"))
            Dim FolderName As String = CStr(DataReader("Folder"))
            Dim UserId As Integer = CInt(DataReader("UserID"))
            Dim UserLogin As String = CStr(DataReader("User"))
            Dim ReportId As Integer = CInt(DataReader("ReportID"))
            Dim Report As String = CStr(DataReader("FileName"))
            Dim EnablePrinting As Boolean = CBool(DataReader("EnablePrinting"))
            Dim EnableExport As Boolean = CBool(DataReader("EnableExport"))
            Add(RestrictedId, FolderId, FolderName, UserId, UserLogin, ReportId, Report, EnablePrinting, EnableExport)
        Loop
    End Sub

#End Region

End Class
