' Holds one row of RestrictedReports, which links a user to a report with separate printing and
' export flags, together with the folder name, user login and file name joined in from other
' tables. An object is either built directly from values or loaded by RestrictedID or by a report
' and user pair. Both loading constructors build a SELECT, pass it to
' FenreNix.GeneralSQL.GetDataReader and hand the reader to LoadFromDataReader, which fills the
' fields from the first row. The instance UpdateDB and InsertIntoDB write the current field values
' back. The shared methods insert, update, delete or test rows from plain arguments without
' needing an object, and the read-only properties turn fields into display text and page links.
Imports System.Text
Imports RSCommon.DBColumnData
Imports System.Data.SqlClient

Public Class RestrictedReport

#Region " Member Variables "
    Private m_RestrictedId As Integer
    Private m_FolderId As Integer
    Private m_FolderName As String
    Private m_ReportID As Integer
    Private m_Report As String
    Private m_UserId As Integer
    Private m_UserLogin As String
    ''' <summary>
    ''' Both flags start True, so an object made with the parameterless constructor, or one whose
    ''' loading query finds no row, reports printing and export as enabled.
    ''' </summary>
    Private m_EnablePrinting As Boolean = True
    Private m_EnableExport As Boolean = True
    ''' <summary>
    ''' Only LoadFromDataReader sets this, and only when its reader yields a row, so objects built
    ''' from values through the other constructors always report False.
    ''' </summary>
    Private m_AreRecordsFound As Boolean = False
#End Region
#Region " Properties "
    Public Property RestrictedId() As Integer
        Get
            Return m_RestrictedId
        End Get
        Set(ByVal Value As Integer)
            m_RestrictedId = Value
        End Set
    End Property

    Public Property FolderId() As Integer
        Get
            Return m_FolderId
        End Get
        Set(ByVal Value As Integer)
            m_FolderId = Value
        End Set
    End Property

    Public Property FolderName() As String
        Get
            Return m_FolderName
        End Get
        Set(ByVal Value As String)
            m_FolderName = Value
        End Set
    End Property

    Public Property UserId() As Integer
        Get
            Return m_UserId
        End Get
        Set(ByVal Value As Integer)
            m_UserId = Value
        End Set
    End Property

    Public Property UserLogin() As String
        Get
            Return m_UserLogin
        End Get
        Set(ByVal Value As String)
            m_UserLogin = Value
        End Set
    End Property

    Public Property ReportID() As Integer
        Get
            Return m_ReportID
        End Get
        Set(ByVal Value As Integer)
            m_ReportID = Value
        End Set
    End Property

    Public Property Report() As String
        Get
            Return m_Report
        End Get
        Set(ByVal Value As String)
            m_Report = Value
        End Set
    End Property

    Public Property EnablePrinting() As Boolean
        Get
            Return m_EnablePrinting
        End Get
        Set(ByVal Value As Boolean)
            m_EnablePrinting = Value
        End Set
    End Property

    ''' <summary>
    ''' Display text for the flag: True gives "Yes" and False gives "No".
    ''' </summary>
    Public ReadOnly Property EnablePrintingString() As String
        Get
            If m_EnablePrinting Then Return "Yes"
            Return "No"
        End Get
    End Property

    Public Property EnableExport() As Boolean
        Get
            Return m_EnableExport
        End Get
        Set(ByVal Value As Boolean)
            m_EnableExport = Value
        End Set
    End Property

    ''' <summary>
    ''' Same Yes/No mapping as EnablePrintingString, applied to the export flag.
    ''' </summary>
    Public ReadOnly Property EnableExportString() As String
        Get
            If m_EnableExport Then Return "Yes"
            Return "No"
        End Get
    End Property

    Public ReadOnly Property EditHref() As String
        Get
            ' Only the report id goes into the link. With ReportID 42 this yields
            ' EditPublishedReport.aspx?Mode=C&ReportId=42&PrintExport=True.
            Return "EditPublishedReport.aspx?Mode=C&" & "ReportId=" & m_ReportID & "&PrintExport=True"
        End Get
    End Property

    Public ReadOnly Property DeleteHref() As String
        Get
            ' Builds a javascript: link that calls a client-side confirmDelete function with the
            ' user id and then the restricted id, each in single quotes; user 7 and restricted row
            ' 15 give javascript:confirmDelete('7', '15').
            Dim str As New StringBuilder
            str.Append("javascript:confirmDelete('")
            str.Append(m_UserId)
            str.Append("', '")
            str.Append(m_RestrictedId)
            str.Append("')")
            Return str.ToString
        End Get
    End Property

    Public ReadOnly Property AreRecordsFound() As Boolean
        Get
            Return m_AreRecordsFound
        End Get
    End Property
#End Region
#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Fills every field from the given values without touching the database;
    ''' RestrictedReportCollection.Add uses this for each row it reads.
    ''' </summary>
    Public Sub New(ByVal RestrictedId As Integer, _
                        ByVal FolderId As Integer, _
                        ByVal FolderName As String, _
                        ByVal UserId As Integer, _
                        ByVal UserLogin As String, _
                        ByVal ReportId As Integer, _
                        ByVal Report As String, _
                        ByVal EnablePrinting As Boolean, _
                        ByVal EnableExport As Boolean)
        MyBase.New()
        m_RestrictedId = RestrictedId
        m_FolderId = FolderId
        m_FolderName = FolderName
        m_UserId = UserId
        m_UserLogin = UserLogin
        m_ReportID = ReportId
        m_Report = Report
        m_EnablePrinting = EnablePrinting
        m_EnableExport = EnableExport
    End Sub

    ''' <summary>
    ''' Sets only the ids and flags, leaving FolderId at 0 and FolderName, UserLogin and Report as
    ''' Nothing, which is enough for UpdateDB and InsertIntoDB since they write just these values.
    ''' </summary>
    Public Sub New(ByVal RestrictedId As Integer, _
                    ByVal UserId As Integer, _
                    ByVal ReportId As Integer, _
                    ByVal EnablePrinting As Boolean, _
                    ByVal EnableExport As Boolean)
        MyBase.New()
        m_RestrictedId = RestrictedId
        m_UserId = UserId
        m_ReportID = ReportId
        m_EnablePrinting = EnablePrinting
        m_EnableExport = EnableExport
    End Sub

    ''' <summary>
    ''' Loads a single row by its RestrictedID. The id is stored before the query, so it is kept
    ''' even when no row comes back; in that case the other fields stay at their defaults and
    ''' AreRecordsFound is False.
    ''' </summary>
    Public Sub New(ByVal RestrictedId As Integer)
        MyBase.New()
        m_RestrictedId = RestrictedId
        Dim sqlStr As New System.Text.StringBuilder
        sqlStr.Append("SELECT RestrictedReports.*, Folders.FolderID, Folders.Folder, Users.[User], Reports.FileName ")
        ' The folder is matched on Reports.FolderID, the report's folder. If
        ' that column names no existing folder, the inner join drops the row and AreRecordsFound
        ' stays False.
        sqlStr.Append("FROM ((RestrictedReports INNER JOIN Reports ON RestrictedReports.ReportID = Reports.ReportID) ")
        sqlStr.Append("INNER JOIN Folders ON Reports.FolderID = Folders.FolderID) ")
        sqlStr.Append("INNER JOIN Users ON RestrictedReports.UserID = Users.UserID ")
        sqlStr.Append("WHERE RestrictedID = ")
        sqlStr.Append(RestrictedId)
        Dim dr As IDataReader = FenreNix.GeneralSQL.GetDataReader(sqlStr.ToString)
        Try
            LoadFromDataReader(dr)
        Finally
            ' The Finally block closes the reader even when a cast inside LoadFromDataReader
            ' throws, for example on a NULL Folder or User value.
            dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the row for a report and user pair. The folder is reached through FolderSecurity and
    ''' UserRoles, so a row comes back only when the report's folder has a security entry whose role
    ''' appears in UserRoles. UserRoles is not filtered by this user, so the joins can repeat the
    ''' same restriction, and only the first row is read.
    ''' </summary>
    Public Sub New(ByVal ReportId As Integer, _
                    ByVal UserId As Integer)
        MyBase.New()
        ' Both ids are stored before the query so that, when nothing matches, the object still
        ' carries the pair that was asked for.
        m_ReportID = ReportId
        Me.UserId = UserId
        Dim sqlStr As New System.Text.StringBuilder
        sqlStr.Append("SELECT RestrictedReports.*, Reports.Title, ")
        sqlStr.Append("Folders.FolderID, Folders.Folder, Users.[User], Reports.FileName ")
        sqlStr.Append("FROM ((Folders INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID) ")
        sqlStr.Append("INNER JOIN UserRoles ON FolderSecurity.RoleID = UserRoles.RoleID) ")
        sqlStr.Append("INNER JOIN ((RestrictedReports INNER JOIN Reports ON RestrictedReports.ReportID = Reports.ReportID) ")
        sqlStr.Append("INNER JOIN Users ON RestrictedReports.UserID = Users.UserID) ON Folders.FolderID = Reports.FolderID ")
        sqlStr.Append("WHERE RestrictedReports.ReportID = ")
        sqlStr.Append(ReportId)
        sqlStr.Append(" AND RestrictedReports.UserID = ")
        sqlStr.Append(UserId)
        Dim dr As IDataReader = FenreNix.GeneralSQL.GetDataReader(sqlStr.ToString)
        Try
            LoadFromDataReader(dr)
        Finally
            dr.Close()
        End Try
    End Sub

    Private Sub LoadFromDataReader(ByVal DataReader As IDataReader)
        ' Reads at most one row and ignores any further rows. With no row, every field keeps the
        ' value set before the call.
        If DataReader.Read Then
            m_AreRecordsFound = True
            m_RestrictedId = CInt(DataReader("RestrictedID"))
            m_FolderId = CInt(DataReader("FolderID"))
            m_FolderName = CStr(DataReader("Folder"))
            m_UserId = CInt(DataReader("UserID"))
            m_UserLogin = CStr(DataReader("User"))
            m_ReportID = CInt(DataReader("ReportID"))
            ' FileName goes through ToString rather than CStr, so a NULL becomes an empty string
            ' here instead of throwing; the collection's loader uses CStr for the same column.
            m_Report = DataReader("FileName").ToString
            m_EnablePrinting = CBool(DataReader("EnablePrinting"))
            m_EnableExport = CBool(DataReader("EnableExport"))
        End If
    End Sub
#End Region
#Region " Persistence "
    ''' <summary>
    ''' Rewrites the row whose RestrictedID equals m_RestrictedId, which is 0 on an object whose id
    ''' was never set. Folder, login and file name are not written.
    ''' </summary>
    Public Sub UpdateDB()
        Dim str As New StringBuilder
        str.Append("UPDATE RestrictedReports SET ReportID = ")
        str.Append(m_ReportID)
        str.Append(", UserID = ")
        str.Append(m_UserId)
        str.Append(", EnablePrinting = ")
        str.Append(FormatBoolean(m_EnablePrinting))
        str.Append(", EnableExport = ")
        str.Append(FormatBoolean(m_EnableExport))
        str.Append(" WHERE RestrictedID = ")
        str.Append(m_RestrictedId)
        FenreNix.GeneralSQL.ExecuteNonQuery(str.ToString)
    End Sub

    ''' <summary> Inserts the record into the database. </summary>
    Public Sub InsertIntoDB()
        ' RestrictedID is not in the column list and m_RestrictedId is not updated afterwards, so
        ' the object keeps its previous id after the insert.
        Dim sqlStr As New System.Text.StringBuilder
        sqlStr.Append("INSERT INTO RestrictedReports(ReportID, UserID, EnablePrinting, EnableExport)")
        sqlStr.Append(" VALUES(")
        sqlStr.Append(m_ReportID)
        sqlStr.Append(", ")
        sqlStr.Append(m_UserId)
        sqlStr.Append(", ")
        sqlStr.Append(FormatBoolean(m_EnablePrinting))
        sqlStr.Append(", ")
        sqlStr.Append(FormatBoolean(m_EnableExport))
        sqlStr.Append(")")
        FenreNix.GeneralSQL.ExecuteInsert(sqlStr.ToString)
    End Sub

    Public Shared Sub DeleteFromDB(ByVal RestrictedId As Integer)
        ' Removes rows with this RestrictedID.
        FenreNix.GeneralSQL.ExecuteNonQuery("DELETE FROM RestrictedReports WHERE RestrictedID = " & RestrictedId)
    End Sub

    Public Shared Sub DeleteFromDBByReportID(ByVal ReportID As Integer)
        ' Clears every user's restriction on this report.
        FenreNix.GeneralSQL.ExecuteNonQuery("DELETE FROM RestrictedReports WHERE ReportID = " & ReportID)
    End Sub

    Public Shared Sub DeleteFromDBByUserID(ByVal userID As Integer)
        ' Clears every restriction held by this user, whatever the report.
        FenreNix.GeneralSQL.ExecuteNonQuery("DELETE FROM RestrictedReports WHERE UserID = " & userID)
    End Sub

    Public Shared Function ExistsInDB(ByVal UserID As Integer, ByVal ReportID As Integer) As Boolean
        ' Only tests whether the pair has at least one row. The reader is closed on both the found
        ' and not-found paths before returning.
        Dim dr As IDataReader = FenreNix.GeneralSQL.GetDataReader("SELECT RestrictedID FROM RestrictedReports WHERE UserID = " & UserID & " AND ReportID = " & ReportID)
        If dr.Read Then
            dr.Close()
            Return True
        End If
        dr.Close()
        Return False
    End Function

    ''' <summary>
    ''' Keyed by the report and user pair instead of RestrictedID. ReportID and UserID are set to
    ''' the same values they are matched on, so only the two flags actually change, and every row
    ''' with that pair is updated.
    ''' </summary>
    Public Shared Sub UpdateDB(ByVal ReportID As Integer, _
                                ByVal UserID As Integer, _
                                ByVal EnablePrinting As Boolean, _
                                ByVal EnableExport As Boolean)
        Dim str As New StringBuilder
        str.Append("UPDATE RestrictedReports SET ReportID = ")
        str.Append(ReportID)
        str.Append(", UserID = ")
        str.Append(UserID)
        str.Append(", EnablePrinting = ")
        str.Append(FormatBoolean(EnablePrinting))
        str.Append(", EnableExport = ")
        str.Append(FormatBoolean(EnableExport))
        str.Append(" WHERE ReportID = ")
        str.Append(ReportID)
        str.Append(" AND UserID = ")
        str.Append(UserID)
        FenreNix.GeneralSQL.ExecuteNonQuery(str.ToString)
    End Sub

    ''' <summary> Inserts the record into the database. </summary>
    Public Shared Sub InsertIntoDB(ByVal ReportID As Integer, _
                                    ByVal UserID As Integer, _
                                    ByVal EnablePrinting As Boolean, _
                                    ByVal EnableExport As Boolean)
        ' Builds the same statement as the instance InsertIntoDB, but from arguments. Nothing here
        ' checks for an existing row with the same pair; ExistsInDB can test for one first.
        Dim sqlStr As New System.Text.StringBuilder
        sqlStr.Append("INSERT INTO RestrictedReports(ReportID, UserID, EnablePrinting, EnableExport)")
        sqlStr.Append(" VALUES(")
        sqlStr.Append(ReportID)
        sqlStr.Append(", ")
        sqlStr.Append(UserID)
        sqlStr.Append(", ")
        sqlStr.Append(FormatBoolean(EnablePrinting))
        sqlStr.Append(", ")
        sqlStr.Append(FormatBoolean(EnableExport))
        sqlStr.Append(")")
        FenreNix.GeneralSQL.ExecuteInsert(sqlStr.ToString)
    End Sub
#End Region
End Class
