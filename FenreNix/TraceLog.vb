' Describes text log files in the Data folder under the BasePath app setting, with one TraceLog
' per file holding its name, size, last write time, full path and whether it exists. Listing and
' bulk deletion scan that folder for .txt files directly. Lookups and deletes by file name go
' through GetDataFilePath, which resolves the name and refuses any path outside the folder.
' Instances are built from FileInfo, either by GetTraceLogFromFileInfo or by the name constructor,
' and expose relative links for opening, emailing and downloading the log.
Imports System.Collections.Generic
Imports System.Data
Imports System.ComponentModel
Imports System.IO
Imports Dorveno.Common

Imports System.Configuration

<DataObject()> _
Public Class TraceLog
    Inherits RSBase


#Region " Constructors "

    Public Sub New()
        FileName = ""
        FileSize = 0
        LastWriteTime = DateTime.MinValue
        FullPath = ""
        Exists = False
    End Sub

    ''' <summary>
    ''' Reads the file once, at construction. FileSize falls back to 0 for a missing file because
    ''' FileInfo.Length throws FileNotFoundException when the file does not exist.
    ''' </summary>
    Public Sub New(ByVal traceLogFileName As String)
        FileName = ""
        FileSize = 0
        LastWriteTime = DateTime.MinValue
        FullPath = ""
        Exists = False

        Dim _filePath As String = GetDataFilePath(traceLogFileName)

        Dim _file As FileInfo = New FileInfo(_filePath)

        FileName = traceLogFileName
        FileSize = If(_file.Exists, _file.Length, 0L)
        LastWriteTime = _file.LastWriteTime
        FullPath = _file.FullName
        Exists = _file.Exists
    End Sub

    Public Sub New(ByVal fileName As String, ByVal fileSize As Long, ByVal lastWriteTime As DateTime, ByVal fullPath As String, ByVal exists As Boolean)
        Me.FileName = ""
        Me.FileSize = 0
        Me.LastWriteTime = DateTime.MinValue
        Me.FullPath = ""
        Me.Exists = False

        Me.FileName = fileName
        Me.FileSize = fileSize
        Me.LastWriteTime = lastWriteTime
        Me.FullPath = fullPath
        Me.Exists = exists
    End Sub

#End Region

#Region " Override Methods "

#End Region

#Region " Internal Static Methods "

    ''' <summary>
    ''' GetFullPath resolves . and .. segments, so the prefix test runs on the real target. With
    ''' BasePath C:\App, "a.txt" resolves to C:\App\Data\a.txt and passes, while "..\web.config"
    ''' resolves to C:\App\web.config and throws. The directory keeps its trailing backslash, so a
    ''' sibling folder such as C:\App\DataOld\ does not pass the prefix test.
    ''' </summary>
    Private Shared Function GetDataFilePath(ByVal fileName As String) As String
        Dim _dirName As String = Path.GetFullPath(ConfigurationManager.AppSettings.Item("BasePath") & "\Data\")
        Dim _filePath As String = Path.GetFullPath(ConfigurationManager.AppSettings.Item("BasePath") & "\Data\" & fileName)

        If Not _filePath.StartsWith(_dirName, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("The file name must refer to a file in the Data folder.", "fileName")
        End If

        Return _filePath
    End Function

    Private Shared Function GetTraceLogFromFileInfo(ByVal logFile As FileInfo) As TraceLog
        If IsNothing(logFile) Then Return Nothing

        Return New TraceLog(logFile.Name, If(logFile.Exists, logFile.Length, 0L), logFile.LastWriteTime, logFile.FullName, logFile.Exists)
    End Function

    ''' <summary>
    ''' Keeps only files whose extension is ".txt" and skips all other files in the folder.
    ''' </summary>
    Private Shared Function GetTraceLogListFromDirectoryFiles(ByVal files As FileInfo()) As List(Of TraceLog)
        Dim _result As List(Of TraceLog) = New List(Of TraceLog)

        For Each _file As FileInfo In files
            If _file.Extension = ".txt" Then
                _result.Add(GetTraceLogFromFileInfo(_file))
            End If
        Next

        Return _result
    End Function

#End Region

#Region " Methods "
    ''' <summary>
    ''' Relies on the Exists flag captured when the object was built, not on a fresh check of the
    ''' disk.
    ''' </summary>
    Public Sub DeleteFromFileSystem()
        If Me.Exists Then System.IO.File.Delete(Me.FullPath)
    End Sub

    ''' <summary>
    ''' Scans only the top level of the Data folder and deletes each .txt file there, without going
    ''' through GetDataFilePath.
    ''' </summary>
    Public Shared Sub DeleteAllLogs()
        Dim _dirName As String = ConfigurationManager.AppSettings.Item("BasePath") & "\Data"
        Dim _dir As DirectoryInfo = New DirectoryInfo(_dirName)

        For Each _file As FileInfo In _dir.GetFiles
            If _file.Extension = ".txt" Then _file.Delete()
        Next
    End Sub

    <DataObjectMethodAttribute(DataObjectMethodType.Select, True)> _
    Public Shared Function GetAllTraceLogs() As List(Of TraceLog)
        Dim _dirName As String = ConfigurationManager.AppSettings.Item("BasePath") & "\Data"
        Dim _dir As DirectoryInfo = New DirectoryInfo(_dirName)

        Return TraceLog.GetTraceLogListFromDirectoryFiles(_dir.GetFiles())
    End Function

    ''' <summary>
    ''' A name inside the Data folder always yields an object, with Exists False and FileSize 0 when
    ''' no such file is present. A name that resolves outside the folder throws ArgumentException.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
    Public Shared Function GetTraceLogByFileName(ByVal fileName As String) As TraceLog
        Dim _filePath As String = GetDataFilePath(fileName)
        Dim _file As FileInfo = New FileInfo(_filePath)

        Return GetTraceLogFromFileInfo(_file)
    End Function

    <DataObjectMethodAttribute(DataObjectMethodType.Delete, False)> _
    Public Shared Sub DeleteFromFileSystem(ByVal fileName As String)
        Dim _filePath As String = GetDataFilePath(fileName)
        Dim _file As FileInfo = New FileInfo(_filePath)

        If _file.Exists Then _file.Delete()
    End Sub

#End Region

#Region "Public properties"
    Public Property FileName() As String

    Public Property FileSize() As Long

    Public Property LastWriteTime() As DateTime

    Public Property FullPath() As String

    Public Property Exists() As Boolean

    ''' <summary>
    ''' The link points at Data/ plus FileName, the same folder that GetDataFilePath resolves
    ''' against.
    ''' </summary>
    Public ReadOnly Property Href() As String
        Get
            Return "javascript:openLog('Data/" & Me.FileName & "')"
        End Get
    End Property

    Public ReadOnly Property EmailHref() As String
        Get
            Return "EmailLog.aspx?FileName=" & Me.FileName
        End Get
    End Property

    Public ReadOnly Property DownloadHref() As String
        Get
            Return "DownloadLog.aspx?FileName=" & Me.FileName
        End Get
    End Property

#End Region
End Class
