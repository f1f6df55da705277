' Loads the ReportConstants table into private fields, exposes them as properties and writes the
' editable ones back. Both constructors load at once: one through SQLHelper via GetFromDB, the
' other through a connection it opens itself. Both end in LoadFromDataReader, which reads every
' row and closes the reader. UpdateDb is the only write path, and it has no WHERE clause, so it
' sets the same values on every row of the table.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Text

''' <summary>
''' Holds the application-wide settings stored in the ReportConstants table.
''' </summary>
''' <remarks></remarks>
Public Class ReportConstant

#Region " Private Variables "

    ''' <summary>
    ''' Fields hold False or Nothing until LoadFromDataReader reads a row; with an empty table they
    ''' keep those values.
    ''' </summary>
    Private m_UseWindowsUserId As Boolean
    Private m_UseFolderSecurity As Boolean
    Private m_UseRowSecurity As Boolean
    Private m_CompanyName As String
    Private m_DefaultViewer As String
    Private m_HelpLine As String
    Private m_UseReportTitle As Boolean
    Private m_IsDebugMode As Boolean
    Private m_TraceLogIsEnabled As Boolean
    Private m_WindowsDomain As String
    Private m_MailFromAddress As String
    Private m_ProductKey As String
    Private m_TestEmailAddress As String
    Private m_EnableViewerChange As Boolean
    Private m_UseReportSecurity As Boolean
    Private m_ProductName As String
    Private m_FooterText As String
    Private m_DefaultStyleSheet As String
    Private m_ProductVersion As String


#End Region

#Region " Properties "

    Public Property UseWindowsUserId() As Boolean
        Get
            Return m_UseWindowsUserId
        End Get
        Set(ByVal Value As Boolean)
            m_UseWindowsUserId = Value
        End Set
    End Property
    Public Property UseFolderSecurity() As Boolean
        Get
            Return m_UseFolderSecurity
        End Get
        Set(ByVal Value As Boolean)
            m_UseFolderSecurity = Value
        End Set
    End Property

    Public Property UseRowSecurity() As Boolean
        Get
            Return m_UseRowSecurity
        End Get
        Set(ByVal Value As Boolean)
            m_UseRowSecurity = Value
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            Return m_CompanyName
        End Get
        Set(ByVal Value As String)
            m_CompanyName = Value
        End Set
    End Property

    Public Property DefaultViewer() As String
        Get
            Return m_DefaultViewer
        End Get
        Set(ByVal Value As String)
            m_DefaultViewer = Value
        End Set
    End Property

    Public Property HelpLine() As String
        Get
            Return m_HelpLine
        End Get
        Set(ByVal Value As String)
            m_HelpLine = Value
        End Set
    End Property

    ''' <summary>
    ''' Set only from the UseReportTitle column and not written back by UpdateDb.
    ''' </summary>
    Public ReadOnly Property UseReportTitle() As Boolean
        Get
            Return m_UseReportTitle
        End Get
    End Property

    Public Property IsDebugMode() As Boolean
        Get
            Return m_IsDebugMode
        End Get
        Set(ByVal Value As Boolean)
            m_IsDebugMode = Value
        End Set
    End Property

    Public Property TraceLogIsEnabled() As Boolean
        Get
            Return m_TraceLogIsEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_TraceLogIsEnabled = Value
        End Set
    End Property

    Public Property WindowsDomain() As String
        Get
            Return m_WindowsDomain
        End Get
        Set(ByVal Value As String)
            m_WindowsDomain = Value
        End Set
    End Property
    Public Property MailFromAddress() As String
        Get
            Return m_MailFromAddress
        End Get
        Set(ByVal Value As String)
            m_MailFromAddress = Value
        End Set
    End Property

    Public Property ProductKey() As String
        Get
            Return m_ProductKey
        End Get
        Set(ByVal Value As String)
            m_ProductKey = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by m_TestEmailAddress, which is loaded from the TestEmailAddress column. UpdateDb
    ''' does not write that column, so a value set here lasts only for this instance.
    ''' </summary>
    Public Property SupportEmail() As String
        Get
            Return m_TestEmailAddress
        End Get
        Set(ByVal Value As String)
            m_TestEmailAddress = Value
        End Set
    End Property
    Public Property EnableViewerChange() As Boolean
        Get
            Return m_EnableViewerChange
        End Get
        Set(ByVal Value As Boolean)
            m_EnableViewerChange = Value
        End Set
    End Property
    Public Property UseReportSecurity() As Boolean
        Get
            Return m_UseReportSecurity
        End Get
        Set(ByVal Value As Boolean)
            m_UseReportSecurity = Value
        End Set
    End Property
    Public Property ProductName() As String
        Get
            Return m_ProductName
        End Get
        Set(ByVal Value As String)
            m_ProductName = Value
        End Set
    End Property
    Public Property FooterText() As String
        Get
            Return m_FooterText
        End Get
        Set(ByVal Value As String)
            m_FooterText = Value
        End Set
    End Property
    Public Property DefaultStyleSheet() As String
        Get
            Return m_DefaultStyleSheet
        End Get
        Set(ByVal Value As String)
            m_DefaultStyleSheet = Value
        End Set
    End Property


    ''' <summary>
    ''' Loaded from the ProductVersion column, empty when that column is null, and not written back
    ''' by UpdateDb.
    ''' </summary>
    Public ReadOnly Property ProductVersion() As String
        Get
            Return m_ProductVersion
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Retrieves data from the database.
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        ' Neither this constructor nor GetFromDB catches anything, so a database error propagates
        ' out of the constructor.
        Me.GetFromDB()
    End Sub

    ''' <summary>
    ''' Retrieves data from the database.
    ''' </summary>
    ''' <param name="UseOwnConnection">
    ''' When true, opens its own connection; otherwise uses the SQL helper.
    ''' </param>
    ''' <remarks>
    ''' This constructor overload opens a connection directly and is intended for use
    ''' at application start-up time before connection pooling is enabled.
    ''' </remarks>
    Sub New(ByVal UseOwnConnection As Boolean)
        If UseOwnConnection Then
            Dim dr As OleDbDataReader
            Dim connref As OleDbConnection
            Dim cmdref As OleDbCommand

            ' Same query as GetFromDB, so both constructor paths load the same data.
            Const sql As String = "SELECT * FROM ReportConstants"

            ' The connection string is read from the ConnectString application setting.
            connref = New OleDbConnection(ConfigurationManager.AppSettings("ConnectString"))
            Try
                connref.Open()
                cmdref = New OleDbCommand(sql, connref)
                ' CloseConnection makes closing the reader in LoadFromDataReader close this
                ' connection as well. The Finally still closes and disposes connref, so the
                ' connection is released even when Open or the query throws.
                dr = cmdref.ExecuteReader(CommandBehavior.CloseConnection)

                Me.LoadFromDataReader(dr)
            Finally
                connref.Close()
                connref.Dispose()
            End Try
        Else
            Me.GetFromDB()
        End If
    End Sub

    ''' <summary>
    ''' Method used to retrieve data from the database by the Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GetFromDB()
        ' The reader is not closed here; LoadFromDataReader closes it in its Finally block.
        Dim dr As OleDbDataReader
        Dim SQL As String

        SQL = "SELECT * FROM ReportConstants"
        dr = SQLHelper.GetDataReader(SQL)

        Me.LoadFromDataReader(dr)
    End Sub

    ''' <summary>
    ''' Updates database with current settings
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateDb()
        ' Booleans and strings are formatted by DBColumnData. LoadFromDataReader also reads
        ' UseReportTitle, TestEmailAddress, ProductName and ProductVersion, but they are left out
        ' here, so only the other settings persist.
        Dim SB As New StringBuilder

        SB.Append("UPDATE ReportConstants SET ")
        SB.Append("UseWindowsUserID = " & DBColumnData.FormatBoolean(Me.m_UseWindowsUserId) & ", ")
        SB.Append("UseFolderSecurity = " & DBColumnData.FormatBoolean(Me.m_UseFolderSecurity) & ", ")
        SB.Append("UseRowSecurity = " & DBColumnData.FormatBoolean(Me.m_UseRowSecurity) & ", ")
        SB.Append("CompanyName = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.m_CompanyName))
        SB.Append(", ")
        ' DefaultViewer maps to the Viewer column, the same column LoadFromDataReader reads it
        ' from.
        SB.Append("Viewer = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.m_DefaultViewer))
        SB.Append(", ")
        SB.Append("HelpLine = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.m_HelpLine))
        SB.Append(", ")
        ' IsDebugMode and TraceLogIsEnabled map to the DebugMode and EnableTraceLog columns.
        SB.Append("DebugMode = " & DBColumnData.FormatBoolean(Me.m_IsDebugMode) & ", ")
        SB.Append("EnableTraceLog = " & DBColumnData.FormatBoolean(Me.m_TraceLogIsEnabled) & ", ")
        SB.Append("ProductKey = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.m_ProductKey))
        SB.Append(", ")
        SB.Append("EnableViewerChange = " & DBColumnData.FormatBoolean(Me.m_EnableViewerChange) & ", ")
        SB.Append("UseReportSecurity = " & DBColumnData.FormatBoolean(Me.m_UseReportSecurity) & ", ")
        SB.Append("FooterText = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.m_FooterText))
        SB.Append(", ")
        SB.Append("DefaultStyleSheet = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.m_DefaultStyleSheet))

        SQLHelper.ExecuteSQLCommand(SB.ToString)
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Each row read overwrites every loaded field, so with several rows the last one wins and with
    ''' none the fields keep their values. Flag columns are assigned directly and must not be null.
    ''' Each text column is checked with IsDBNull and becomes an empty string when null.
    ''' </summary>
    Private Sub LoadFromDataReader(ByVal DataReader As OleDbDataReader)
        ' A null reader is recorded as an informational event-log entry, and execution then
        ' continues into the Try.
        If DataReader Is Nothing Then
            Dim myEventLog As New EventLog()

            'Set the Source of the event log, to the name of the Application
            myEventLog.Source = "Dorveno Application"

            myEventLog.WriteEntry("ReportConstant.LoadFromDataReader: DataReader is null", _
                                  EventLogEntryType.Information)
        End If

        ' The Finally closes the reader on success and failure alike. This also closes the
        ' connection when the reader was opened with CloseConnection.
        Try
        Do While (DataReader.Read())
            m_UseWindowsUserId = DataReader("UseWindowsUserID")
            m_UseFolderSecurity = DataReader("UseFolderSecurity")
            m_UseRowSecurity = DataReader("UseRowSecurity")
            m_UseReportTitle = DataReader("UseReportTitle")
            m_IsDebugMode = DataReader("DebugMode")
            m_TraceLogIsEnabled = DataReader("EnableTracelog")
            ' ProductKey, like each text column below, becomes an empty string when null, so these
            ' properties are not Nothing once a row is loaded.
            If (IsDBNull(DataReader("ProductKey"))) Then
                m_ProductKey = ""
            Else
                m_ProductKey = DataReader("ProductKey")
            End If
            If (IsDBNull(DataReader("CompanyName"))) Then
                m_CompanyName = ""
            Else
                m_CompanyName = DataReader("CompanyName")
            End If
            If (IsDBNull(DataReader("Viewer"))) Then
                m_DefaultViewer = ""
            Else
                m_DefaultViewer = DataReader("Viewer")
            End If
            If (IsDBNull(DataReader("HelpLine"))) Then
                m_HelpLine = ""
            Else
                m_HelpLine = DataReader("HelpLine")
            End If
            m_EnableViewerChange = DataReader("EnableViewerChange")
            m_UseReportSecurity = DataReader("UseReportSecurity")
            If (IsDBNull(DataReader("TestEmailAddress"))) Then
                m_TestEmailAddress = ""
            Else
                m_TestEmailAddress = DataReader("TestEmailAddress")
            End If
            If (IsDBNull(DataReader("ProductName"))) Then
                m_ProductName = ""
            Else
                m_ProductName = DataReader("ProductName")
            End If
            If (IsDBNull(DataReader("FooterText"))) Then
                m_FooterText = ""
            Else
                m_FooterText = DataReader("FooterText")
            End If
            If (IsDBNull(DataReader("DefaultStyleSheet"))) Then
                m_DefaultStyleSheet = ""
            Else
                m_DefaultStyleSheet = DataReader("DefaultStyleSheet")
            End If
            If (IsDBNull(DataReader("ProductVersion"))) Then
                m_ProductVersion = ""
            Else
                m_ProductVersion = DataReader("ProductVersion")
            End If

        Loop
        Finally
        DataReader.Close()
        End Try

    End Sub

#End Region

End Class
