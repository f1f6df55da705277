' Represents one row of the LoggedInUsers table, pairing a session ID with a user ID and the time
' the row was written. Shared helpers insert, delete and look up those rows by session ID. They
' work on the table directly and never use an instance's properties. Single quotes in session and
' user IDs are doubled before the values go into the SQL text.
Imports System.Data.OleDb

Public Class LoggedInUser

#Region " Member Variables "

    Private _SessionId As String = ""
    Private _UserId As String = ""
    Private _StartDate As DateTime

#End Region

#Region " Properties "

    Public Property SessionId() As String
        Get
            Return _SessionId
        End Get
        Set(ByVal value As String)
            _SessionId = value
        End Set
    End Property

    Public Property UserId() As String
        Get
            Return _UserId
        End Get
        Set(ByVal value As String)
            _UserId = value
        End Set
    End Property

    Public Property StartDate() As DateTime
        Get
            Return _StartDate
        End Get
        Set(ByVal value As DateTime)
            _StartDate = value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal SessionId As String, ByVal UserId As String, ByVal StartDate As DateTime)
        MyBase.New()
        Me.SessionId = SessionId
        Me.UserId = UserId
        Me.StartDate = StartDate
    End Sub

#End Region

#Region " Shared Functions "

    ''' <summary>
    ''' StartDate is always Now at insert time, formatted by DBColumnData.FormatDate, so the caller
    ''' cannot supply a different start time.
    ''' </summary>
    Public Shared Sub InsertIntoDB(ByVal SessionId As String, ByVal UserId As String)

        Dim sqlstring As String

        sqlstring = String.Format("INSERT INTO LoggedInUsers (SessionID, UserID, StartDate) VALUES('{0}', '{1}', {2})", Replace(SessionId, "'", "''"), Replace(UserId, "'", "''"), DBColumnData.FormatDate(Now))

        SQLHelper.ExecuteSQLCommand(sqlstring)

    End Sub

    ''' <summary>
    ''' Deletes every row with this session ID, so a session inserted twice is cleared in one call.
    ''' </summary>
    Public Shared Sub DeleteFromDB(ByVal SessionId As String)
        'Delete the LoggedInUsers from the database
        Dim sqlString As String = String.Format("DELETE FROM LoggedInUsers WHERE SessionID = '{0}'", Replace(SessionId, "'", "''"))
        SQLHelper.ExecuteSQLCommand(sqlString)
    End Sub

    ''' <summary>
    ''' Returns True when at least one row exists for the session; reading a single row is enough,
    ''' and the reader is closed right after.
    ''' </summary>
    Public Shared Function IsLoggedIn(ByVal SessionId As String) As Boolean
        'Check whether the session is in the LoggedInUsers table

        Dim dr As OleDbDataReader
        Dim sqlstring As String = String.Format("SELECT * FROM LoggedInUsers WHERE SessionID = '{0}'", Replace(SessionId, "'", "''"))
        dr = SQLHelper.GetDataReader(sqlstring)
        If dr.Read Then
            IsLoggedIn = True
        Else
            IsLoggedIn = False
        End If
        dr.Close()

    End Function

#End Region

End Class
