' Writes a plain-text trace log into the Data folder under the BasePath setting, one file per
' signed-in web user or a shared unknown file otherwise. The constructor resolves the path first,
' which also captures the current HttpContext and whether code runs inside a web request; the
' header and every web-page line depend on that state. A new file gets a summary header, each
' write method adds a timestamped comment line followed by its data and flushes, and callers must
' call Close when done to release the file.
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Diagnostics

Public Class EVSATOLog

    Private m_Writer As StreamWriter
    Private m_FilePath As String
    Private m_IsWeb As Boolean

    ' For web page information
    Private m_HttpContext As HttpContext

    ''' <summary>
    ''' GetFileName must run before anything is written because it sets m_HttpContext and m_IsWeb.
    ''' </summary>
    Public Sub New()
        m_FilePath = GetFileName()

        ' File.AppendText creates the file when it is missing, so both branches open it the same
        ' way; only a fresh file gets the header.
        If File.Exists(m_FilePath) Then
            m_Writer = File.AppendText(m_FilePath)
        Else
            m_Writer = File.AppendText(m_FilePath)
            WriteSummaryEntry()
        End If

    End Sub

    Public Sub WriteEntry(ByVal Comment As String, ByVal DataLabel As String, ByVal Data As String)
        ' Inside a web request each entry is prefixed with the page path and query string.
        If m_IsWeb Then WriteWebPageLine()
        WriteCommentLine(Comment)
        m_Writer.WriteLine(DataLabel & "=" & Data)
        m_Writer.WriteLine()
        m_Writer.Flush()
    End Sub

    Public Sub WriteComment(ByVal Comment As String)
        If m_IsWeb Then WriteWebPageLine()
        WriteCommentLine(Comment)
        m_Writer.WriteLine()
        m_Writer.Flush()
    End Sub

    Public Sub WriteStackTrace(ByVal Comment As String, ByVal StackTrace As StackTrace)
        If m_IsWeb Then WriteWebPageLine()
        WriteCommentLine(Comment)
        m_Writer.WriteLine("StackTrace=")
        m_Writer.WriteLine()

        Dim I As Integer
        Dim iSF As StackFrame
        For I = 0 To StackTrace.FrameCount - 1
            iSF = StackTrace.GetFrame(I)
            m_Writer.WriteLine(("File: " & iSF.GetFileName))
            m_Writer.WriteLine(("Line: " & iSF.GetFileLineNumber))
            m_Writer.WriteLine(("Method: " & iSF.GetMethod().ToString))
            m_Writer.WriteLine()
        Next

        m_Writer.Flush()

    End Sub


    Public Sub WriteSummaryEntry()
        Dim ProductShortName As String = FenreNix.ReportConstant.GetReportConstantProductName

        m_Writer.WriteLine("Trace Log for " & ProductShortName)
        m_Writer.WriteLine("Created on: " & Date.Now)
        ' User, version, database and server details are written only inside a web request.
        If m_IsWeb Then
            m_Writer.WriteLine("User=" & Dorveno.RSCommon.GetCurrentUser)
            m_Writer.WriteLine(ProductShortName & " Version=" & Dorveno.RSCommon.GetDLLVersion)
            m_Writer.WriteLine(ProductShortName & " Database=" & FenreNix.GeneralSQL.GetDatabaseType)
            m_Writer.WriteLine("")
            m_Writer.WriteLine("Server=" & m_HttpContext.Request.ServerVariables("SERVER_NAME"))
            m_Writer.WriteLine("IISVersion=" & m_HttpContext.Request.ServerVariables("SERVER_SOFTWARE"))
            m_Writer.WriteLine("Browser=" & m_HttpContext.Request.ServerVariables("HTTP_USER_AGENT"))

        End If
        m_Writer.WriteLine()
        m_Writer.Flush()
    End Sub

    Public Sub Close()
        m_Writer.Close()
    End Sub

    Private Function GetFileName() As String
        Dim sb As New StringBuilder
        sb.Append(System.Configuration.ConfigurationManager.AppSettings("BasePath"))
        sb.Append("\Data\")

        m_HttpContext = HttpContext.Current
        ' Outside a web request the name is Log_unknown.txt with no product prefix.
        If m_HttpContext Is Nothing Then
            sb.Append("Log_unknown.txt")
            m_IsWeb = False

        Else
            Dim ProductShortName As String = FenreNix.ReportConstant.GetReportConstantProductName

            ' The session's RSUser names the file, so a login of abc gives the product name
            ' followed by Log_abc.txt; without a user, web calls share the product name followed
            ' by Log_unknown.txt.
            Dim RSUser As FenreNix.User = CType(m_HttpContext.Session("RSUser"), FenreNix.User)
            If Not RSUser Is Nothing Then
                sb.Append(ProductShortName)
                sb.Append("Log_")
                sb.Append(RSUser.UserLogin)
                sb.Append(".txt")
            Else

                sb.Append(ProductShortName)
                sb.Append("Log_unknown.txt")
            End If
            m_IsWeb = True
        End If

        Return (sb.ToString)

    End Function

    Private Sub WriteWebPageLine()
        Dim sb As New StringBuilder
        sb.Append("WebPage=")
        sb.Append(m_HttpContext.Request.ServerVariables("PATH_INFO"))

        Dim QueryString As String = m_HttpContext.Request.QueryString.ToString
        ' The question mark is added only when a query string is present.
        If QueryString.Length > 0 Then
            sb.Append("?")
            sb.Append(QueryString)
        End If

        m_Writer.WriteLine(sb.ToString)
    End Sub

    Private Sub WriteCommentLine(ByVal Comment As String)
        ' Date.Now is formatted with the current culture, so the timestamp layout follows the
        ' server's settings.
        m_Writer.WriteLine("" & Date.Now & " - " & Comment)
    End Sub

End Class
