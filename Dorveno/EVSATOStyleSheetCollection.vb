' Holds an EVSATOStyleSheet for each .css file found in the Style folder under the BasePath
' setting when the collection is built. The folder is scanned once in the constructor, so later
' changes on disk appear only through Add. Enumeration yields the EVSATOStyleSheet objects in the
' order they were added, and Count, IsSynchronized and SyncRoot come straight from the inner
' ArrayList.
Imports System.Collections

Public Class EVSATOStyleSheetCollection
    Implements ICollection

    Private m_StyleList As ArrayList

    ' Implementation of ICollection
    Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        ' CopyTo always throws, so callers must enumerate instead.
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return (m_StyleList.Count)
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return (m_StyleList.IsSynchronized)
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return (m_StyleList.SyncRoot)
        End Get
    End Property

    Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return (m_StyleList.GetEnumerator())
    End Function

    Public Sub New()
        m_StyleList = New ArrayList

        Dim StylePath As String = System.Configuration.ConfigurationManager.AppSettings("BasePath") & "\Style"
        Dim StyleFolder As New System.IO.DirectoryInfo(StylePath)
        Dim fi As System.IO.FileInfo
        ' Only files directly in the folder are listed, and a missing folder makes GetFiles throw.
        For Each fi In StyleFolder.GetFiles
            Select Case fi.Extension
                ' Files with any other extension are ignored.
                Case ".css"
                    Add(fi.Name)
            End Select
        Next
    End Sub

    Public Sub Add(ByVal FileName As String)
        Dim NewStylesheet As EVSATOStyleSheet = New EVSATOStyleSheet(FileName)
        m_StyleList.Add(NewStylesheet)
    End Sub

End Class
