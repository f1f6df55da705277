Option Strict On

''' <summary>
''' Holds the details of one log file. All values are fixed when the object is built, and no member
''' reads the file again afterwards.
''' </summary>
Public Class EVSATOTraceLog

	Private m_FileName As String
	Private m_FileSize As Long
	Private m_LastWriteTime As Date
	Private m_FullPath As String
	Private m_Exists As Boolean

	''' <summary>
	''' Gets or sets the name of the trace log file.
	''' </summary>
	''' <value>Filename</value>
	''' <returns>Filename</returns>
	''' <remarks></remarks>
	Public Property FileName() As String
		Get
			Return m_FileName
		End Get
		Set(ByVal Value As String)
			m_FileName = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the size of the trace log file (in bytes).
	''' </summary>
	''' <value>File size</value>
	''' <returns>File size</returns>
	''' <remarks></remarks>
	Public Property FileSize() As Long
		Get
			Return m_FileSize
		End Get
		Set(ByVal Value As Long)
			m_FileSize = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the last modified time of the trace log file.
	''' </summary>
	''' <value>Last modified time</value>
	''' <returns>Last modified time</returns>
	''' <remarks></remarks>
	Public Property LastWriteTime() As Date
		Get
			Return m_LastWriteTime
		End Get
		Set(ByVal Value As Date)
			m_LastWriteTime = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the full path to the trace log file.
	''' </summary>
	''' <value>Full path name</value>
	''' <returns>Full path name</returns>
	''' <remarks></remarks>
	Public Property FullPath() As String
		Get
			Return m_FullPath
		End Get
		Set(ByVal Value As String)
			m_FullPath = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets a value that indicates whether the trace log file exists.
	''' </summary>
	''' <value>True/False</value>
	''' <returns>True/False</returns>
	''' <remarks></remarks>
	Public Property Exists() As Boolean
		Get
			Return m_Exists
		End Get
		Set(ByVal Value As Boolean)
			m_Exists = Value
		End Set
	End Property

	''' <summary>
	''' Returns button link for hyperlink containing javascript.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Href() As String
		Get
			Dim mbuf As New System.Text.StringBuilder
			' A forward slash is used because this is a relative web address for the page script.
			' The disk path built in the constructor uses "\Data\" instead.
			mbuf.Append("javascript:openLog('")
			mbuf.Append("Data/")
			mbuf.Append(m_FileName)
			mbuf.Append("')")
			Return mbuf.ToString
		End Get
	End Property

	''' <summary>
	''' Returns email log file address.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property EmailHref() As String
		Get
			Dim mbuf As New System.Text.StringBuilder
			mbuf.Append("EmailLog.aspx?FileName=")
			mbuf.Append(m_FileName)
			Return mbuf.ToString
		End Get
	End Property

	''' <summary>
	''' Returns download log file address.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property DownloadHref() As String
		Get
			Dim mbuf As New System.Text.StringBuilder
			mbuf.Append("DownloadLog.aspx?FileName=")
			mbuf.Append(m_FileName)
			Return mbuf.ToString
		End Get
	End Property

	''' <summary>
	''' Constructor.
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		'
		' default constructor
		'
	End Sub

	''' <summary>
	''' Constructor.
	''' </summary>
	''' <param name="FileName">Name of the log file.</param>
	''' <remarks></remarks>
	Public Sub New(ByVal FileName As String)

		Dim buf As New System.Text.StringBuilder
		buf.Append(Configuration.ConfigurationManager.AppSettings("BasePath"))
		buf.Append("\Data\")
		buf.Append(FileName)

		Dim oFileInfo As New IO.FileInfo(buf.ToString)

		' FileInfo.FullName already has ".." segments resolved, and GetFullPath keeps the trailing
		' backslash, so a sibling folder such as "DataOld" cannot pass the prefix test. For
		' example, BasePath "C:\Site" gives "C:\Site\Data\", and FileName "..\web.config" resolves
		' to "C:\Site\web.config" and is rejected. Case is ignored, as it is for Windows paths.
		Dim dataFolder As String = IO.Path.GetFullPath(Configuration.ConfigurationManager.AppSettings("BasePath") & "\Data\")
		If Not oFileInfo.FullName.StartsWith(dataFolder, StringComparison.OrdinalIgnoreCase) Then
			Throw New ArgumentException("The file name must refer to a file in the Data folder.", "FileName")
		End If

		m_FileName = FileName
		' Length throws FileNotFoundException for a missing file, so this constructor only
		' completes for a file that exists. This read must stay after the folder check.
		m_FileSize = oFileInfo.Length
		m_LastWriteTime = oFileInfo.LastWriteTime
		m_FullPath = oFileInfo.FullName
		m_Exists = oFileInfo.Exists

	End Sub

	''' <summary>
	''' Constructor.
	''' </summary>
	''' <param name="FileName">Name of the log file.</param>
	''' <param name="FileSize">Size (in bytes) of the log file.</param>
	''' <param name="LastWriteTime">Last modified time.</param>
	''' <param name="FullPath">Full path name.</param>
	''' <param name="Exists">True/False (whether the file exists).</param>
	''' <remarks></remarks>
	Public Sub New(ByVal FileName As String, ByVal FileSize As Long, ByVal LastWriteTime As Date, ByVal FullPath As String, ByVal Exists As Boolean)
		m_FileName = FileName
		m_FileSize = FileSize
		m_LastWriteTime = LastWriteTime
		m_FullPath = FullPath
		m_Exists = Exists
	End Sub

	''' <summary>
	''' Delete the log from the file system if it exists.
	''' </summary>
	''' <remarks></remarks>
	Public Sub DeleteFromFileSystem()
		' This uses the Exists value captured at construction, not a fresh check of the disk.
		If Me.m_Exists Then
			IO.File.Delete(Me.m_FullPath)
		End If
	End Sub

	''' <summary>
	''' Only files directly in Data whose extension is exactly ".txt" are deleted. The comparison is
	''' case-sensitive, so ".TXT" files stay. This filter matches EVSATOTraceLogCollection, so the
	''' listed logs are the ones this removes.
	''' </summary>
	Public Shared Sub DeleteAllLogs()
		Dim path As String = Configuration.ConfigurationManager.AppSettings("BasePath") & "\Data"
		Dim DirInfo As New IO.DirectoryInfo(path)
		Dim FileList As IO.FileInfo() = DirInfo.GetFiles()
		Dim File As IO.FileInfo
		For Each File In FileList
			If File.Extension = ".txt" Then
				File.Delete()
			End If
		Next
	End Sub

End Class
