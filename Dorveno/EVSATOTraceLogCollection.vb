Option Strict On
Imports System.IO
Imports System.Text

''' <summary>
''' Gets a list of EVSATOTraceLog objects. 
''' </summary>
''' <remarks></remarks>
Public Class EVSATOTraceLogCollection : Implements ICollection

	'/ Private instance variables
	Private m_LogList As ArrayList

	''' <summary>
	''' Gets the number of log files in this collection.
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
		Get
			Return (Me.m_LogList.Count)
		End Get
	End Property

	''' <summary>
	''' Gets a value that indicates whether access to the collection is synchronized.
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
		Get
			Return (Me.m_LogList.IsSynchronized)
		End Get
	End Property

	''' <summary>
	''' Gets an object to use for synchronizing access to the collection.
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
		Get
			Return (Me.m_LogList.SyncRoot)
		End Get
	End Property

	''' <summary>
	''' Copies the elements of the ICollection to an Array, starting at a particular Array index.
	''' </summary>
	''' <param name="array"></param>
	''' <param name="index"></param>
	''' <remarks></remarks>
	Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
		' CopyTo always throws, so callers must enumerate the collection instead.
		Throw New Exception("This method is not supported in this implementation")
	End Sub

	''' <summary>
	''' Returns an enumerator that can iterate through a collection.
	''' </summary>
	''' <remarks></remarks>
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return (Me.m_LogList.GetEnumerator)
	End Function

	''' <summary>
	''' Default contructor. Loads the collection with all log files.
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()

		' The Data folder is listed once, here. A missing folder makes GetFiles throw
		' DirectoryNotFoundException. Files written later only appear in a new instance.
		Me.m_LogList = New ArrayList

		Dim oFileInfo As IO.FileInfo()
		Dim oFileInfoObj As IO.FileInfo

		Dim buf As New StringBuilder
		buf.Append(Configuration.ConfigurationManager.AppSettings("BasePath"))
		buf.Append("\Data")

		Dim oDirInfo As New IO.DirectoryInfo(buf.ToString)

		oFileInfo = oDirInfo.GetFiles
		For Each oFileInfoObj In oFileInfo
			' This is the same case-sensitive ".txt" filter as EVSATOTraceLog.DeleteAllLogs, so
			' change both together. Exists is always True at this point because GetFiles returns
			' only files that are present.
			If oFileInfoObj.Extension = ".txt" Then
				Me.Add(oFileInfoObj.Name, oFileInfoObj.Length, oFileInfoObj.LastWriteTime, oFileInfoObj.FullName, oFileInfoObj.Exists)
			End If
		Next

	End Sub

	''' <summary>
	''' Adds an item to the collection.
	''' </summary>
	''' <param name="FileName">Log file name.</param>
	''' <param name="FileSize">Log file size in bytes.</param>
	''' <param name="LastWriteTime">Log file last modified time.</param>
	''' <param name="FullPath">Full path name of log file.</param>
	''' <param name="Exists">True/False (does the file exists).</param>
	''' <remarks></remarks>
	Public Sub Add(ByVal FileName As String, ByVal FileSize As Long, ByVal LastWriteTime As Date, ByVal FullPath As String, ByVal Exists As Boolean)

		Dim oTraceLog As EVSATOTraceLog

		' The field-by-field constructor does no Data-folder check and no file access, so the
		' values are stored exactly as given.
		oTraceLog = New EVSATOTraceLog(FileName, FileSize, LastWriteTime, FullPath, Exists)
		Me.m_LogList.Add(oTraceLog)

	End Sub

End Class
