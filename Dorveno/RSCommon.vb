' Reads and writes the application's key/value settings file under the BasePath app setting,
' writes exception traces to the log, and sends HTML mail with an optional file attachment. Every
' typed getter loads the whole file into a DataSet, scans its first table for the first row whose
' column 0 matches its key, and for most keys calls UpdateDorvenoConfig to store a default when
' the key is missing, so a read can rewrite the file. UpdateDorvenoConfig is the only writer and
' serializes its read, edit and replace on a shared lock; the getters read without it. SendEmail
' and EmailReport read IsSendEmailOneAtATimeOn to choose between one message per address and one
' message to all addresses, and read IsTraceLogOn before logging each recipient.
Imports System.IO
Imports System.Net.Mail
Imports System.Configuration
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Security.Cryptography
Imports FenreNix

''' <summary>
''' Shared helpers. Every setting is read from BasePath\Data\Dorveno.config on each call, with no
''' caching. Most getters write a default back when a key is absent, so reading a setting can change
''' the file.
''' </summary>
Public Class RSCommon
    Inherits RSComponentBase

#Region "Standard Functions"

    ''' <summary>
    ''' Shared by every caller in this process. Only UpdateDorvenoConfig takes it, so two writers
    ''' cannot interleave their read, edit and replace of the file.
    ''' </summary>
    Private Shared ReadOnly DorvenoConfigLock As New Object()

    ''' <summary>
    ''' Writes an optional comment, the exception message, the message and source of every nested
    ''' inner exception, and the stack trace, then closes the log. Any failure inside, including a
    ''' Nothing Comment or MyException, is swallowed, so the method never throws to its caller and
    ''' may then log nothing.
    ''' </summary>
    Public Shared Sub CreateTraceLogEntry(ByVal MyException As System.Exception, ByVal logSource As String, ByVal Comment As String)

        Try
            Dim strInnerException As String = ""
            Dim ie As System.Exception
            Dim log As New EVSATOLog()
            ' Whitespace-only comments are skipped.
            If Comment.Trim.Length > 0 Then log.WriteComment(Comment)
            log.WriteEntry(logSource, "Exception", MyException.Message)

            ie = MyException.InnerException
            Do While ie IsNot Nothing
                ' Each level adds two line breaks before its message and two before its source. An
                ' exception with two nested causes yields two such blocks, outermost cause first.
                strInnerException &= String.Format("{0}{0}Inner Exception: {1}{0}{0}Source: {2}", vbCrLf, ie.Message, ie.Source)
                ie = ie.InnerException
            Loop

            ' Written even when there is no inner exception, in which case the entry text is
            ' empty.
            log.WriteEntry(logSource, "Inner Exception", strInnerException)
            log.WriteEntry(logSource, "StackTrace", MyException.StackTrace)
            log.Close()
        Catch ex As Exception
            ' Do nothing.
        End Try

    End Sub

    ''' <summary>
    ''' Built from the executing assembly's version as Major.Minor.Build; the revision part is
    ''' dropped.
    ''' </summary>
    Public Shared Function GetDLLVersion() As String
        Dim VerMajor As Integer = Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major
        Dim VerMinor As Integer = Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor
        Dim VerBuild As Integer = Reflection.Assembly.GetExecutingAssembly.GetName.Version.Build

        Return CStr(VerMajor) & "." & CStr(VerMinor) & "." & CStr(VerBuild)
    End Function

    ''' <summary>
    ''' Falls back to "Unknown" both outside a web request and when the session holds no user under
    ''' "RSUser".
    ''' </summary>
    Public Shared Function GetCurrentUser() As String
        Dim currentUser As String = ""
        Dim context As HttpContext = HttpContext.Current
        If context Is Nothing Then
            currentUser = "Unknown"
        Else
            Dim MyUser As User = CType(context.Session("RSUser"), User)
            If MyUser IsNot Nothing Then currentUser = MyUser.UserLogin Else currentUser = "Unknown"
        End If

        Return currentUser
    End Function

    ''' <summary>
    ''' Unlike most flag getters, this one never writes a default: a missing or empty TraceLog entry
    ''' simply means off. The mail methods call it before logging each recipient, so every call
    ''' rereads the whole file.
    ''' </summary>
    Public Shared Function IsTraceLogOn() As Boolean
        ' Read Dorveno config file to see if trace logging should be active.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim TraceSetting As String = ""
        ' There is no Try here. A missing file, unreadable XML or a file with no table raises
        ' straight to the caller.
        DorvenoDS.ReadXml(DorvenoDoc)
        ' The settings live in the first table: column 0 is the key and column 1 the value. The
        ' first matching row wins and later duplicates are ignored, which matches how
        ' UpdateDorvenoConfig picks its row.
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            ' Key matching is exact and case-sensitive: "tracelog" or "TraceLog " does not match.
            If row(0).ToString = "TraceLog" Then
                TraceSetting = row(1).ToString
                Exit For
            End If
        Next


        ' Only the exact string "1" means on. Values such as "true", " 1" or "01" all give False.
        If TraceSetting.Length > 0 Then
            If TraceSetting = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The flag getters below share one shape: read the file, take the first matching row, store a
    ''' default if the key is absent, then treat exactly "1" as True. Here the default is "1", so a
    ''' file without the key turns user security on and gains that entry.
    ''' </summary>
    Public Shared Function IsUserSecurityOn() As Boolean
        ' Read Dorveno config file to see if user security should be active.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        ' configFound separates a missing key from a present but empty one, and the checks below
        ' treat the two differently.
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "EnableUserSecurity" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        ' The Boolean from UpdateDorvenoConfig is ignored. If the write fails, this call still
        ' answers with the default, and the next call tries to store it again.
        If configFound = False Then
            UpdateDorvenoConfig("EnableUserSecurity", "1")
            myConfig = "1"
        End If

        ' A present but empty value is not replaced and reads as False. The string getters further
        ' down behave differently and rewrite blank values.
        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A missing IncludeDate entry is added with the value "0", so it reads as off.
    ''' </summary>
    Public Shared Function IsIncludeDateOn() As Boolean
        ' Read Dorveno config file to see if the date should be included.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "IncludeDate" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("IncludeDate", "0")
            myConfig = "0"
        End If

        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' SendEmail and EmailReport read this on every send to choose per-address sending. A missing
    ''' key is stored as "1", so a file without it means one message per recipient.
    ''' </summary>
    Public Shared Function IsSendEmailOneAtATimeOn() As Boolean

        ' Read Dorveno config file to see if emails should be sent one at a time.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "eMailOneAtATime" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("eMailOneAtATime", "1")
            myConfig = "1"
        End If

        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A missing ShowAllParameters entry is stored as "1", so it reads as on.
    ''' </summary>
    Public Shared Function IsShowAllParametersOn() As Boolean

        ' Read Dorveno config file to see if all parameters should be shown.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "ShowAllParameters" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("ShowAllParameters", "1")
            myConfig = "1"
        End If

        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A missing key is stored as "0", so print security stays off until it is set explicitly.
    ''' </summary>
    Public Shared Function IsGlobalPrintSecurityOn() As Boolean
        ' Read Dorveno config file to see if global print security should be active.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "GlobalPrintSecurity" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("GlobalPrintSecurity", "0")
            myConfig = "0"
        End If


        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same defaulting as the print setting: an absent key is stored as "0" and reads as off.
    ''' </summary>
    Public Shared Function IsGlobalExportSecurityOn() As Boolean

        ' Read Dorveno config file to see if global export security should be active.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "GlobalExportSecurity" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("GlobalExportSecurity", "0")
            myConfig = "0"
        End If


        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' An absent OpenHyperlinks key is stored as "0" and reads as off.
    ''' </summary>
    Public Shared Function IsOpenHyperlinksOn() As Boolean

        ' Read Dorveno config file to see if hyperlinks should be opened.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "OpenHyperlinks" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("OpenHyperlinks", "0")
            myConfig = "0"
        End If

        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' An absent key is stored as "0". The method only reports the flag; no encryption happens
    ''' here.
    ''' </summary>
    Public Shared Function IsEncryptPasswordsOn() As Boolean

        ' Read Dorveno config file to see if passwords should be encrypted.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "EncryptPasswords" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("EncryptPasswords", "0")
            myConfig = "0"
        End If

        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' An absent RSExpressActive key is stored as "1", so the feature reads as active by default.
    ''' </summary>
    Public Shared Function IsRSExpressActive() As Boolean

        ' Read Dorveno config file to see if RS Express is active.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "RSExpressActive" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("RSExpressActive", "1")
            myConfig = "1"
        End If

        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The key read and written is RSExpressUseUniqueKey, not the method name. An absent key
    ''' defaults to "0".
    ''' </summary>
    Public Shared Function UseRSExpressUniqueKey() As Boolean

        ' Read Dorveno config file to see if RS Express should use a unique key.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "RSExpressUseUniqueKey" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("RSExpressUseUniqueKey", "0")
            myConfig = "0"
        End If

        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' An absent MinimizeHomePageData key is stored as "0" and reads as off.
    ''' </summary>
    Public Shared Function UseMinimizeHomePageData() As Boolean

        ' Read Dorveno config file to see if Minimize Home Page Data is active.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "MinimizeHomePageData" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("MinimizeHomePageData", "0")
            myConfig = "0"
        End If

        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' An absent DisplayFavorites key is stored as "0", so favorites are hidden by default.
    ''' </summary>
    Public Shared Function DisplayFavorites() As Boolean

        ' Read Dorveno config file to see if Favorites is to be displayed.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "DisplayFavorites" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("DisplayFavorites", "0")
            myConfig = "0"
        End If

        If myConfig.Length > 0 Then
            If myConfig = "1" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' From here on, the string getters also treat a present but whitespace-only value as missing
    ''' and overwrite it with the default, so they never return a blank string.
    ''' </summary>
    Public Shared Function GetErrorEmailAddresses() As String
        ' Read Dorveno config file to retrieve Error Email Addresses
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "ErrorEmailAddresses" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("ErrorEmailAddresses", "support@vendor.example")
            myConfig = "support@vendor.example"
        Else
            ' For example, an entry stored as "   " is rewritten in the file with the default
            ' address, and that address is returned.
            If myConfig.Trim.Length = 0 Then
                UpdateDorvenoConfig("ErrorEmailAddresses", "support@vendor.example")
                myConfig = "support@vendor.example"
            End If
        End If

        Return myConfig
    End Function

    ''' <summary>
    ''' The stored option is returned as text and is not checked against the listed numbers, so any
    ''' non-blank value such as "9" comes back unchanged. Missing or blank becomes "2".
    ''' </summary>
    Public Shared Function GetEmailSystem() As String
        ' Read Dorveno config file to retrieve Email System
        ' Options are:  1 = config File
        '               2 = "sender" system.net Mail object.
        '               3 = DotNetOpenMail object
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "EmailSystem" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("EmailSystem", "2")
            myConfig = "2"
        Else
            If myConfig.Trim.Length = 0 Then
                UpdateDorvenoConfig("EmailSystem", "2")
                myConfig = "2"
            End If
        End If

        Return myConfig
    End Function

    ''' <summary>
    ''' The stored viewer name is returned unchecked. A missing or blank entry is replaced by the
    ''' CRWebViewer default.
    ''' </summary>
    Public Shared Function GetDefaultViewer() As String
        ' Read Dorveno config file to retrieve default viewer to use.
        ' Options are:  QVReport - Crystal Quick View
        '               CRWebViewer - Crystal Web Viewer
        '               AXWebViewer - Active X Web Viewer
        '               PDFViewer - Pdf Viewer.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "DefaultViewer" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("DefaultViewer", "CRWebViewer")
            myConfig = "CRWebViewer"
        Else
            If myConfig.Trim.Length = 0 Then
                UpdateDorvenoConfig("DefaultViewer", "CRWebViewer")
                myConfig = "CRWebViewer"
            End If
        End If

        Return myConfig
    End Function

    ''' <summary>
    ''' Returned as stored, with no case folding, so "Off" and "off" are different values to
    ''' callers. Missing or blank becomes "off".
    ''' </summary>
    Public Shared Function GetScheduleHistoryType() As String
        ' Read Dorveno config file to retrieve the schedule history type.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "ScheduleHistoryType" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("ScheduleHistoryType", "off")
            myConfig = "off"
        Else
            If myConfig.Trim.Length = 0 Then
                UpdateDorvenoConfig("ScheduleHistoryType", "off")
                myConfig = "off"
            End If
        End If

        Return myConfig
    End Function

    ''' <summary>
    ''' Returns the number of days as an Integer, storing 30 when the key is absent.
    ''' </summary>
    Public Shared Function GetScheduleHistoryDuration() As Integer
        ' Read Dorveno config file to retrieve number of days to keep schedule history as an integer.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As Integer = 0
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "ScheduleHistoryDuration" Then
                ' CInt raises an exception to the caller for text it cannot convert, such as "abc"
                ' or an empty entry. A decimal is rounded to even: "7.5" gives 8 and "8.5" also
                ' gives 8.
                myConfig = CInt(row(1).ToString)
                configFound = True
                Exit For
            End If
        Next

        ' The default is written to the file as the text "30" and returned as the number 30.
        If configFound = False Then
            UpdateDorvenoConfig("ScheduleHistoryDuration", "30")
            myConfig = 30
        Else
            If myConfig.ToString.Trim.Length = 0 Then
                UpdateDorvenoConfig("ScheduleHistoryDuration", "30")
                myConfig = 30
            End If
        End If

        Return myConfig
    End Function

    ''' <summary>
    ''' The time is returned as text, "01:00" by default. Its format is not checked here.
    ''' </summary>
    Public Shared Function GetScheduleHistoryCleanupTime() As String
        ' Read Dorveno config file to retrieve the time of day to clean up schedule history.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "ScheduleHistoryCleanupTime" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("ScheduleHistoryCleanupTime", "01:00")
            myConfig = "01:00"
        Else
            If myConfig.Trim.Length = 0 Then
                UpdateDorvenoConfig("ScheduleHistoryCleanupTime", "01:00")
                myConfig = "01:00"
            End If
        End If

        Return myConfig
    End Function

    ''' <summary>
    ''' A missing or blank title is replaced in the file by "Dorveno Home".
    ''' </summary>
    Public Shared Function GetDorvenoHomeTitle() As String
        ' Read Dorveno config file to retrieve Dorveno Home Title.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "DorvenoHomeTitle" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("DorvenoHomeTitle", "Dorveno Home")
            myConfig = "Dorveno Home"
        Else
            If myConfig.Trim.Length = 0 Then
                UpdateDorvenoConfig("DorvenoHomeTitle", "Dorveno Home")
                myConfig = "Dorveno Home"
            End If
        End If

        Return myConfig
    End Function

    ''' <summary>
    ''' The default text is both written to the file and returned. After the first call the file
    ''' holds it, so later edits made in the file take effect.
    ''' </summary>
    Public Shared Function GetDorvenoHomeMessage() As String
        ' Read Dorveno config file to Dorveno Home Message.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        Dim defaultText As String = "Dorveno allows you to publish and schedule your Crystal Reports, Office documents, Acrobat documents and hyperlinks in a secure central location."
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "DorvenoHomeMessage" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            UpdateDorvenoConfig("DorvenoHomeMessage", defaultText)
            myConfig = defaultText
        Else
            If myConfig.Trim.Length = 0 Then
                UpdateDorvenoConfig("DorvenoHomeMessage", defaultText)
                myConfig = defaultText
            End If
        End If

        Return myConfig
    End Function

    ''' <summary>
    ''' For a missing key, a non-empty SMTPServer from application appSettings is copied into the
    ''' file; otherwise "Default" is stored. A present but blank entry becomes "Default" without
    ''' consulting appSettings. For example, with no file entry and appSettings SMTPServer set to
    ''' "mailhost", the file gains "mailhost" and that value is returned.
    ''' </summary>
    Public Shared Function GetSMTPServer() As String
        ' Read Dorveno config file to retrieve SMTP Server.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim myConfig As String = ""
        Dim configFound As Boolean = False
        DorvenoDS.ReadXml(DorvenoDoc)
        For Each row As System.Data.DataRow In DorvenoDS.Tables(0).Rows
            If row(0).ToString = "SMTPServer" Then
                myConfig = row(1).ToString
                configFound = True
                Exit For
            End If
        Next

        If configFound = False Then
            Dim _smtpServer As String = ConfigurationManager.AppSettings("SMTPServer")
            If _smtpServer IsNot Nothing Then
                If _smtpServer.Length > 0 Then
                    UpdateDorvenoConfig("SMTPServer", _smtpServer)
                    myConfig = _smtpServer
                Else
                    UpdateDorvenoConfig("SMTPServer", "Default")
                    myConfig = "Default"
                End If
            Else
                UpdateDorvenoConfig("SMTPServer", "Default")
                myConfig = "Default"
            End If
        Else
            If myConfig.Trim.Length = 0 Then
                UpdateDorvenoConfig("SMTPServer", "Default")
                myConfig = "Default"
            End If
        End If

        Return myConfig
    End Function

    ''' <summary>
    ''' Generic lookup that returns the first matching value. It returns "" for a missing key, an
    ''' empty value or any read failure, and logs the failure. It never writes a default, so callers
    ''' cannot tell a missing key from an empty one.
    ''' </summary>
    Public Shared Function ReadDorvenoConfig(ByVal ElementToReturn As String) As String
        ' Read Dorveno config file to retrieve the value of the given element.
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim MyElement As String = ""
        Dim Row As System.Data.DataRow
        Try
            DorvenoDS.ReadXml(DorvenoDoc)
            For Each Row In DorvenoDS.Tables(0).Rows
                If Row(0).ToString = ElementToReturn Then
                    MyElement = Row(1).ToString
                    Exit For
                End If
            Next
            Return MyElement
        Catch ex As Exception
            Dim log As New EVSATOLog()
            log.WriteEntry("RSCommon.ReadDorvenoConfig", "Exception", ex.Message)
            log.WriteEntry("RSCommon.ReadDorvenoConfig", "StackTrace", ex.StackTrace)
            log.Close()
            Return ""
        End Try
    End Function

    Public Shared Function UpdateDorvenoConfig(ByVal ElementToUpdate As String, ByVal NewValue As String) As Boolean
        Dim DorvenoDS As New DataSet("RSConfigDataSet")
        Dim DorvenoDoc As String = ConfigurationManager.AppSettings("BasePath") + "\Data\Dorveno.config"
        Dim Found As Boolean = False
        Dim RSConfigRow As System.Data.DataRow
        Try
            SyncLock DorvenoConfigLock
            ' Reloading inside the lock makes the edit apply to the latest contents, so a value
            ' written by another thread just before is kept.
            DorvenoDS.ReadXml(DorvenoDoc)
            For Each RSConfigRow In DorvenoDS.Tables(0).Rows
                ' Only the first matching row changes. Later duplicates keep their old values, and
                ' every reader also stops at the first match.
                If RSConfigRow(0).ToString = ElementToUpdate Then
                    RSConfigRow(1) = NewValue
                    Found = True
                    Exit For
                End If
            Next

            If Found = False Then
                ' Must add Element
                Dim log As New EVSATOLog()
                log.WriteComment("RSCommon.UpdateDorvenoConfig - Adding element: " + ElementToUpdate)
                log.Close()
                ' NewRow follows the table's existing columns, so the key and value land in
                ' positions 0 and 1. The new row is appended at the end of the table.
                RSConfigRow = DorvenoDS.Tables(0).NewRow
                RSConfigRow(0) = ElementToUpdate
                RSConfigRow(1) = NewValue
                DorvenoDS.Tables(0).Rows.Add(RSConfigRow)

            End If

            ' The whole file is written from the DataSet to a temporary file that then replaces the original.
            Dim TempDoc As String = DorvenoDoc + ".tmp"
            ' Values are saved as text. The next ReadXml infers the schema again from the written
            ' elements.
            DorvenoDS.WriteXml(TempDoc)
            ' File.Replace needs the target to exist, which the earlier ReadXml already required.
            ' Passing Nothing keeps no backup copy.
            File.Replace(TempDoc, DorvenoDoc, Nothing)
            End SyncLock
            Return True
        Catch ex As Exception
            Dim log As New EVSATOLog()
            log.WriteEntry("RSCommon.UpdateDorvenoConfig", "Exception", ex.Message)
            log.WriteEntry("RSCommon.UpdateDorvenoConfig", "StackTrace", ex.StackTrace)
            log.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one HTML message, with an optional attachment, to a semicolon-separated address
    ''' string. Every argument must be non-Nothing because each one is trimmed. Depending on
    ''' IsSendEmailOneAtATimeOn, it sends either one message per address or a single message to all
    ''' addresses. Send failures are logged and not rethrown.
    ''' </summary>
    Public Shared Sub SendEmail(ByVal emailAddress As String, _
                                ByVal mailFrom As String, _
                                ByVal subjectLine As String, _
                                ByVal emailBody As String, _
                                ByVal attachmentFile As String)

        ' Create the mail message
        Using mail As New MailMessage()
            ' A blank sender leaves From unset, so the sender must then come from the
            ' application's mail settings.
            If mailFrom.Trim.Length > 0 Then
                mail.From = New MailAddress(mailFrom)
            End If
            mail.Subject = subjectLine
            mail.Body = emailBody
            mail.IsBodyHtml = True
            mail.BodyEncoding = Encoding.Default

            ' Add the attachment.        
            If attachmentFile.Trim.Length > 0 Then
                ' A path that does not exist is skipped silently, and the mail goes out without an
                ' attachment.
                Dim fileInfo As New FileInfo(attachmentFile)

                ' Check if file exists before adding to attachment.
                If fileInfo.Exists = True Then
                    Dim attachment As Attachment = New Attachment(fileInfo.FullName)
                    mail.Attachments.Add(attachment)
                End If
            End If

            ' The parameterless SmtpClient takes its host, port and credentials from the
            ' system.net mailSettings section of the application configuration. Disposing the
            ' message at End Using also disposes its attachment and releases the file.
            Using smtpMail As New SmtpClient()
                If IsSendEmailOneAtATimeOn() = True Then
                    Dim EmailAddressList As String()
                    ' For a blank address string the list stays Nothing, so the loop below is
                    ' skipped and nothing is sent.
                    If emailAddress.Trim.Length > 0 Then
                        EmailAddressList = emailAddress.Split(Convert.ToChar(";"))
                    End If

                    If EmailAddressList IsNot Nothing Then
                        Dim FixedEmail As String
                        For Each FixedEmail In EmailAddressList
                            ' Entries of one character or less are skipped. For example, "a;;b;"
                            ' splits into four entries, two of them empty, and sends two messages.
                            ' Entries are added as split, without trimming.
                            If FixedEmail.Trim.Length > 1 Then
                                If IsTraceLogOn() = True Then
                                    Dim log As New EVSATOLog()
                                    log.WriteEntry("Email Report", "EmailTo", FixedEmail)
                                    log.Close()
                                End If
                                Try
                                    ' The same MailMessage is reused, so clearing To before each
                                    ' send keeps every message to a single recipient.
                                    mail.To.Clear()
                                    mail.To.Add(FixedEmail)
                                    ' Rewind the attachments: an earlier send read them to their end
                                    For Each a As Attachment In mail.Attachments
                                        a.ContentStream.Position = 0
                                    Next
                                    ' A failure for one address is logged, and the loop continues
                                    ' with the next address.
                                    smtpMail.Send(mail)
                                Catch ex As Exception
                                    Dim log As New EVSATOLog()
                                    log.WriteComment("Unable to send mail.")
                                    log.WriteEntry("Email Report", "Email Address", FixedEmail)
                                    log.WriteEntry("Email Report", "Exception", ex.Message)
                                    log.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
                                    If ex.InnerException IsNot Nothing Then log.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
                                    log.Close()
                                End Try
                            End If
                        Next
                        Return
                    End If
                Else
                    Dim FixedAddress As String = ""
                    If emailAddress.Trim.Length > 0 Then
                        ' Semicolons become commas because MailAddressCollection.Add accepts a
                        ' comma-separated list. For example, "a;b" becomes "a,b".
                        FixedAddress = emailAddress.Replace(";", ",")
                    End If
                    mail.To.Clear()

                    Try
                        ' With a blank input, FixedAddress stays "" and Add throws. The failure is
                        ' only logged.
                        mail.To.Add(FixedAddress)
                        smtpMail.Send(mail)
                    Catch ex As Exception
                        Dim log As New EVSATOLog()
                        log.WriteComment("Unable to send mail.")
                        log.WriteEntry("Email Report", "Exception", ex.Message)
                        log.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
                        If ex.InnerException IsNot Nothing Then log.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
                        log.Close()
                    End Try
                End If
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Mails a scheduled job's report. The body is built from the job's MailBody plus optional
    ''' schedule-option texts. Recipients come from SendMailTo and, when UseRoleForEmail is set,
    ''' from a role, with UserIDFromRole naming the single user when UseEachUserInRole is set. The
    ''' mail is sent either per recipient or as one combined message, and send errors are logged.
    ''' </summary>
    Public Shared Sub EmailReport(ByVal MyJob As FenreNix.ScheduleJob, ByVal AttachmentFile As String, Optional ByVal UserIDFromRole As Integer = 0)

        Using mail As New MailMessage()
            ' In VB, comparing a string with Nothing treats Nothing as "", so an empty MailFrom is
            ' also skipped.
            If MyJob.MailFrom <> Nothing Then
                mail.From = New MailAddress(MyJob.MailFrom)
            End If
            mail.Subject = MyJob.MailSubject

            ' Check if there should be text at the end of email body to Edit Schedule
            If ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "EditSchedule") <> "" Then
                Dim EditScheduleText As String = ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "EditScheduleText")
                MyJob.MailBody += "<br /><br />" & EditScheduleText
            End If

            ' Check if there should be text at the end of email body to Run Report Now
            If ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "RunReport") <> "" Then
                Dim RunReportNowText As String = ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "RunReportText")
                MyJob.MailBody += "<br /><br />" & RunReportNowText
            End If

            ' Check if there should be text at the end of email body to Unsubscribe address.
            Dim OptInOutUnsubscribeEmail As String = ""
            ' The unsubscribe text is not added here. It is appended per recipient below, with its
            ' "<EmailAddress>" placeholder replaced by that recipient's address.
            If ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "UnsubscribeFlag") <> "" Then
                OptInOutUnsubscribeEmail = ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "UnsubscribeText")
            End If

            mail.Body = MyJob.MailBody
            mail.IsBodyHtml = True
            mail.BodyEncoding = Encoding.Default

            ' Add the attachment.        
            Dim fileInfo As New FileInfo(AttachmentFile)

            ' Check if file exists before adding to attachment.
            If fileInfo.Exists = True Then
                Dim attachment As Attachment = New Attachment(fileInfo.FullName)
                mail.Attachments.Add(attachment)
            End If

            Using smtpMail As New SmtpClient()

                Dim SendOneAtATime As Boolean = IsSendEmailOneAtATimeOn()     ' Read from config file first.

                ' Allow Schedule job override of global setting
                If SendOneAtATime = False Then
                    ' The job option can only switch per-recipient sending on, and only with the
                    ' exact value "yes". It cannot switch off the global setting.
                    If ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "EmailOneAtATime") = "yes" Then
                        SendOneAtATime = True
                    End If
                End If

                If SendOneAtATime = True Then
                    ' If UseRoleForEmail is True then get users in Role
                    If MyJob.UseRoleForEmail = True Then
                        ' UserIDFromRole matters only on this branch. Its default of 0 is passed
                        ' straight to User.GetUserByID.
                        If MyJob.UseEachUserInRole = True Then
                            Dim MyUser As New User
                            MyUser = User.GetUserByID(UserIDFromRole)

                            ' A user with a blank email address gets nothing on this branch.
                            If MyUser.Email.Trim.Length > 0 Then
                                If IsTraceLogOn() = True Then
                                    Dim log As New EVSATOLog()
                                    log.WriteEntry("Email Report", "EmailTo", MyUser.Email.Trim)
                                    log.Close()
                                End If
                                Try
                                    If OptInOutUnsubscribeEmail.Trim.Length > 0 Then
                                        Dim FixedEmail As String = ""
                                        ' The body is rebuilt from MyJob.MailBody for each
                                        ' recipient, so unsubscribe lines do not accumulate. For
                                        ' example, the text "Remove <EmailAddress>" becomes
                                        ' "Remove " followed by the user's trimmed address, after
                                        ' two line breaks.
                                        Dim FixedMailBody As String = MyJob.MailBody

                                        FixedEmail = OptInOutUnsubscribeEmail.Replace("<EmailAddress>", MyUser.Email.Trim)
                                        FixedMailBody &= "<br /><br />" & FixedEmail

                                        mail.Body = FixedMailBody
                                    End If

                                    ' The subject set here, MailSubject followed by " for " and
                                    ' the login, stays on the message for the SendMailTo sends
                                    ' that follow.
                                    mail.Subject = MyJob.MailSubject & " for " & MyUser.UserLogin
                                    mail.To.Clear()
                                    mail.To.Add(MyUser.Email.Trim)
                                    smtpMail.Send(mail)
                                Catch ex As Exception
                                    Dim log As New EVSATOLog()
                                    log.WriteComment("Unable to send mail.")
                                    log.WriteEntry("Email Report", "Email Address", MyUser.Email.Trim)
                                    log.WriteEntry("Email Report", "Exception", ex.Message)
                                    If ex.InnerException IsNot Nothing Then log.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
                                    log.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
                                    log.Close()
                                End Try
                            End If
                        Else
                            ' Every user in the role with a non-blank email address gets a
                            ' separate message. Users with a blank address are skipped.
                            Dim UsersInRole As List(Of User)
                            UsersInRole = User.GetUsersInRole(MyJob.RoleID)
                            For Each MyUser As User In UsersInRole
                                If MyUser.Email.Trim.Length > 0 Then
                                    If IsTraceLogOn() = True Then
                                        Dim log As New EVSATOLog()
                                        log.WriteEntry("Email Report", "EmailTo", MyUser.Email.Trim)
                                        log.Close()
                                    End If
                                    Try
                                        If OptInOutUnsubscribeEmail.Trim.Length > 0 Then
                                            Dim FixedEmail As String = ""
                                            Dim FixedMailBody As String = MyJob.MailBody

                                            FixedEmail = OptInOutUnsubscribeEmail.Replace("<EmailAddress>", MyUser.Email.Trim)
                                            FixedMailBody &= "<br /><br />" & FixedEmail

                                            mail.Body = FixedMailBody
                                        End If

                                        ' Clearing To before each add keeps every role message to
                                        ' one address.
                                        mail.To.Clear()
                                        mail.To.Add(MyUser.Email.Trim)
                                        ' Rewind the attachments: an earlier send read them to their end
                                        For Each a As Attachment In mail.Attachments
                                            a.ContentStream.Position = 0
                                        Next
                                        smtpMail.Send(mail)
                                    Catch ex As Exception
                                        Dim log As New EVSATOLog()
                                        log.WriteComment("Unable to send mail.")
                                        log.WriteEntry("Email Report", "Email Address", MyUser.Email.Trim)
                                        log.WriteEntry("Email Report", "Exception", ex.Message)
                                        If ex.InnerException IsNot Nothing Then log.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
                                        log.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
                                        log.Close()
                                    End Try
                                End If
                            Next
                        End If
                    End If

                    ' After any role recipients, the explicit SendMailTo addresses are sent one by
                    ' one under the same rules as SendEmail: split on ";", with entries of one
                    ' character or less skipped.
                    Dim EmailAddressList As String()
                    If MyJob.SendMailTo IsNot Nothing Then
                        If MyJob.SendMailTo.Trim.Length > 0 Then
                            EmailAddressList = MyJob.SendMailTo.Split(Convert.ToChar(";"))
                        End If
                    End If

                    If EmailAddressList IsNot Nothing Then
                        Dim FixedEmail As String
                        For Each FixedEmail In EmailAddressList
                            If FixedEmail.Trim.Length > 1 Then
                                If IsTraceLogOn() = True Then
                                    Dim log As New EVSATOLog()
                                    log.WriteEntry("Email Report", "EmailTo", FixedEmail)
                                    log.Close()
                                End If
                                Try
                                    If OptInOutUnsubscribeEmail.Trim.Length > 0 Then
                                        Dim AlteredEmail As String = ""
                                        Dim FixedMailBody As String = MyJob.MailBody

                                        ' Each address gets its own unsubscribe line, built afresh
                                        ' from MyJob.MailBody.
                                        AlteredEmail = OptInOutUnsubscribeEmail.Replace("<EmailAddress>", FixedEmail)
                                        FixedMailBody &= "<br /><br />" & AlteredEmail

                                        mail.Body = FixedMailBody
                                    End If

                                    mail.To.Clear()
                                    mail.To.Add(FixedEmail)
                                    ' Rewind the attachments: an earlier send read them to their end
                                    For Each a As Attachment In mail.Attachments
                                        a.ContentStream.Position = 0
                                    Next
                                    smtpMail.Send(mail)
                                Catch ex As Exception
                                    Dim log As New EVSATOLog()
                                    log.WriteComment("Unable to send mail.")
                                    log.WriteEntry("Email Report", "Email Address", FixedEmail)
                                    log.WriteEntry("Email Report", "Exception", ex.Message)
                                    If ex.InnerException IsNot Nothing Then log.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
                                    log.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
                                    log.Close()
                                End Try
                            End If
                        Next
                        ' The early return ends the method. Without SendMailTo addresses, control
                        ' reaches the end of the Using blocks anyway.
                        Return
                    End If
                Else
                    ' Collect all email address and send once.

                    Dim myEmailAddressList As String = ""
                    If MyJob.SendMailTo IsNot Nothing Then
                        If MyJob.SendMailTo.Trim.Length > 0 Then
                            ' For example, SendMailTo "a;b" plus role addresses c and d gives
                            ' "a,b,c,d", which goes out as a single message.
                            myEmailAddressList = MyJob.SendMailTo.Replace(";", ",")
                        End If
                    End If

                    ' If UseRoleForEmail is True then get users in Role
                    If MyJob.UseRoleForEmail = True Then
                        If MyJob.UseEachUserInRole = True Then
                            Dim MyUser As New User
                            MyUser = User.GetUserByID(UserIDFromRole)

                            ' The unsubscribe line built here carries this user's address and goes
                            ' in the one message sent to every collected recipient.
                            If MyUser.Email.Trim.Length > 0 Then
                                If IsTraceLogOn() = True Then
                                    Dim log As New EVSATOLog()
                                    log.WriteEntry("Email Report", "EmailTo", MyUser.Email.Trim)
                                    log.Close()
                                End If

                                If OptInOutUnsubscribeEmail.Trim.Length > 0 Then
                                    Dim AlteredEmail As String = ""
                                    Dim FixedMailBody As String = MyJob.MailBody

                                    AlteredEmail = OptInOutUnsubscribeEmail.Replace("<EmailAddress>", MyUser.Email.Trim)
                                    FixedMailBody &= "<br /><br />" & AlteredEmail

                                    mail.Body = FixedMailBody
                                End If

                                mail.Subject = MyJob.MailSubject & " for " & MyUser.UserLogin
                                If myEmailAddressList.Trim.Length > 0 Then
                                    myEmailAddressList &= "," & MyUser.Email.Trim
                                Else
                                    myEmailAddressList = MyUser.Email.Trim
                                End If
                            End If
                        Else
                            Dim UsersInRole As List(Of User)
                            UsersInRole = User.GetUsersInRole(MyJob.RoleID)
                            ' In the all-users case, the addresses are only collected, and no
                            ' unsubscribe text is added to the shared body.
                            For Each MyUser As User In UsersInRole
                                If MyUser.Email.Trim.Length > 0 Then
                                    If myEmailAddressList.Trim.Length > 0 Then
                                        myEmailAddressList &= "," & MyUser.Email.Trim
                                    Else
                                        myEmailAddressList = MyUser.Email.Trim
                                    End If
                                End If
                            Next
                        End If
                    End If

                    mail.To.Clear()
                    ' This Add sits outside the Try. If no address was collected, Add receives ""
                    ' and throws to the caller instead of the error being logged.
                    mail.To.Add(myEmailAddressList)

                    Try
                        ' A single failed send reaches none of the recipients. It is logged once,
                        ' with the full address list.
                        smtpMail.Send(mail)
                    Catch ex As Exception
                        Dim log As New EVSATOLog()
                        log.WriteComment("Unable to send mail.")
                        log.WriteEntry("Email Report", "Email Address", myEmailAddressList)
                        log.WriteEntry("Email Report", "Exception", ex.Message)
                        If ex.InnerException IsNot Nothing Then log.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
                        log.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
                        log.Close()
                    End Try

                End If

            End Using
        End Using
    End Sub

#End Region


End Class
