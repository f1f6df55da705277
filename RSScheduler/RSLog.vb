' Appends timestamped trace entries to a scheduler log text file whose location comes from the
' BasePath app setting. Each instance opens the file for appending in its constructor and writes a
' header only when the file did not exist yet. Every write method flushes at once. Callers create
' an instance, write their entries, then Close it to release the file.
Imports System.IO
Imports System.Diagnostics


Imports System.Configuration

Public Class RSLog

#Region "Member Variable"
  Private _writer As StreamWriter
#End Region

#Region "Constructors"
  Public Sub New()
    ' Checked before AppendText, since AppendText creates a missing file and the header must go
    ' only into a new one.
    Dim IsNewFile As Boolean = Not File.Exists(GetFileName)
    _writer = File.AppendText(GetFileName)
    If IsNewFile Then
      WriteSummaryEntry()
    End If
  End Sub
#End Region

#Region "Methods"
  Public Sub WriteEntry(ByVal Comment As String, _
                        ByVal DataLabel As String, _
                        ByVal Data As String)
    WriteCommentLine(Comment)
    _writer.WriteLine(DataLabel & ": " & Data)
    _writer.WriteLine()
    _writer.Flush()
  End Sub
  Public Sub WriteComment(ByVal Comment As String)
    WriteCommentLine(Comment)
    _writer.WriteLine()
    _writer.Flush()
  End Sub
  Public Sub WriteStackTrace(ByVal Comment As String, _
                             ByVal StackTrace As StackTrace)
    Dim x As Integer
    Dim StackFrame As StackFrame
    WriteCommentLine(Comment)
    _writer.WriteLine("StackTrace=")
    _writer.WriteLine()
    For x = 0 To StackTrace.FrameCount - 1
      StackFrame = StackTrace.GetFrame(x)
      _writer.WriteLine("File: " & StackFrame.GetFileName)
      _writer.WriteLine("Line: " & StackFrame.GetFileLineNumber)
      _writer.WriteLine("Method: " & StackFrame.GetMethod.ToString)
      _writer.WriteLine()
    Next
    _writer.Flush()
  End Sub
  Public Sub WriteSummaryEntry()
    _writer.WriteLine("Trace Log for Scheduler")
    _writer.WriteLine("Created on: " & Date.Now)
    _writer.WriteLine()
    _writer.Flush()
  End Sub
  ''' <summary>
  ''' Must be called once writing is done, because the constructor holds the file open until then.
  ''' </summary>
  Public Sub Close()
    _writer.Close()
  End Sub

  Private Function GetFileName() As String
    Return ConfigurationManager.AppSettings.Item("BasePath") & "\Data\SchedulerLog.txt"
  End Function
  Private Sub WriteCommentLine(ByVal Comment As String)
    _writer.WriteLine(Date.Now & " - " & Comment)
  End Sub

#End Region
End Class
