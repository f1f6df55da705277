' Saves one posted file into a report folder during construction and exposes the outcome through
' read-only flags. The target is BasePath\ReportFolders\, then the folder path that
' FenreNix.DocumentFolder resolves from FolderID, then the file's bare name. A missing file or
' empty name leaves both flags False, and a failed save sets ErrorOccured and logs details through
' EVSATOLog.
Imports System.Web

Public Class FileUploader

    Dim _FileWasUploaded As Boolean = False
    Public ReadOnly Property FileWasUploaded() As Boolean
        Get
            Return (_FileWasUploaded)
        End Get
    End Property

    Dim _FileName As String
    Public ReadOnly Property FileName() As String
        Get
            Return (_FileName)
        End Get
    End Property

    Dim _ErrorOccured As Boolean = False
    Public ReadOnly Property ErrorOccured() As Boolean
        Get
            Return (_ErrorOccured)
        End Get
    End Property

    Public Sub New(ByVal FolderID As Integer, ByVal UploadedFile As HttpPostedFile)

        If Not (UploadedFile Is Nothing) Then

            _FileName = UploadedFile.FileName
            ' An empty name means the form field was submitted without a file.
            If FileName.Length > 0 Then

                ' Form full path
                Dim FolderPath As String = FenreNix.DocumentFolder.GetFullFolderPath(FolderID, False, "\")
                Dim FilePath As String = System.Configuration.ConfigurationManager.AppSettings("BasePath") & "\ReportFolders\" & FolderPath & "\"

                ' Strip the path from the uploaded filename
                _FileName = IO.Path.GetFileName(FileName)

                Dim FullPath As String = FilePath & FileName

                ' Now save the file to the full path...
                Try
                    ' A save into a folder that does not exist throws and lands in the Catch.
                    UploadedFile.SaveAs(FullPath)
                    _FileWasUploaded = True

                Catch ex As Exception
                    _FileWasUploaded = False
                    _ErrorOccured = True

                    Dim Log As New EVSATOLog
                    Log.WriteComment("Unable to upload file (" & FullPath & ")")
                    ' Message, stack trace and any inner exception are logged as separate entries
                    ' in one log file.
                    Log.WriteEntry("FileUploader.New(Folder, UploadedFile)", "Exception", ex.Message)
                    Log.WriteEntry("FileUploader.New(Folder, UploadedFile)", "StackTrace", ex.StackTrace)
                    If ex.InnerException IsNot Nothing Then
                        Log.WriteEntry("FileUploader.New(Folder, UploadedFile)", "InnerException", ex.InnerException.ToString)
                    End If
                    Log.Close()
                End Try

            End If

        End If

    End Sub

End Class
