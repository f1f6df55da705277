' Holds the report viewer's print mode, loaded from the ReportViewerOptions table when an instance
' is built and saved back by UpdateDb. GetFromDB selects every row with no filter or order and
' keeps only the first one returned. UpdateDb writes only to rows whose UserID is -1.
Option Explicit On 

Imports System.Data.OleDb

Public Class ReportViewerOptions

#Region "Properties"

    Private _ReportViewerOptionsID As Integer
    Public Property ReportViewerOptionsID() As Integer
        Get
            Return _ReportViewerOptionsID
        End Get
        Set(ByVal Value As Integer)
            _ReportViewerOptionsID = Value
        End Set
    End Property

    Private _UserId As Integer

    Public Property UserId() As Integer
        Get
            Return _UserId
        End Get
        Set(ByVal Value As Integer)
            _UserId = Value
        End Set
    End Property

    Dim _PrintMode As String

    Public Property PrintMode() As String
        Get
            Return _PrintMode
        End Get
        Set(ByVal Value As String)
            _PrintMode = Value
        End Set
    End Property


#End Region

    Public Sub New()
        GetFromDB()
    End Sub

#Region "Database Helper Functions"
    Public Sub GetFromDB()
        Dim rdr As OleDbDataReader
        rdr = SQLHelper.GetDataReader("SELECT * FROM ReportViewerOptions")
        LoadFromDataReader(rdr)
        rdr.Close()
    End Sub

    Public Sub UpdateDb()
        ' Single quotes in PrintMode are doubled so the value fits inside the SQL literal.
        SQLHelper.ExecuteSQLCommand("UPDATE ReportViewerOptions SET PrintMode = '" & Replace(Me.PrintMode, "'", "''") & "' WHERE UserID = -1")
    End Sub

    ''' <summary>
    ''' When there are no rows, the properties keep their defaults: 0, 0 and Nothing.
    ''' </summary>
    Private Sub LoadFromDataReader(ByVal DataReader As OleDbDataReader)
        If DataReader.Read Then
            ReportViewerOptionsID = DataReader("ReportViewerOptionsID")
            UserId = DataReader("UserID")
            PrintMode = DataReader("PrintMode").ToString
        End If
    End Sub
#End Region
End Class
