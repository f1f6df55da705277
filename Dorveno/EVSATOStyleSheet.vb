' Describes one stylesheet by file name and derives its full path inside the Style folder under
' the BasePath setting.
Imports System.Configuration

Public Class EVSATOStyleSheet

    Private _FileName As String
    Public Property FileName() As String
        Get
            Return (_FileName)
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property

    Public ReadOnly Property FilePath() As String
        Get
            Return (String.Format("{0}\Style\{1}", ConfigurationManager.AppSettings("BasePath"), FileName))
        End Get
    End Property

    ''' <summary>
    ''' Checked against the disk on every read, so the result reflects the file's current state.
    ''' </summary>
    Public ReadOnly Property ExistsOnDisk() As Boolean
        Get
            Dim FileInfo As New System.IO.FileInfo(FilePath)
            Return (FileInfo.Exists)
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal FileName As String)
        Me.FileName = FileName
    End Sub

End Class
