' Holds one document record: its folder ID, file name, title, description, report type, author and
' author contact, viewer and active flag, on top of the inherited ID and audit fields. Strings
' start empty and Active starts True, so a new instance counts as active until set otherwise.
Imports System

Public Class DocumentDetails
    Inherits DetailsBase

    ''' <summary>
    ''' There is no initializer, so this is 0 until set.
    ''' </summary>
    Private _FolderID As Integer
    Public Property FolderID() As Integer
        Get
            Return _FolderID
        End Get
        Set(ByVal Value As Integer)
            _FolderID = Value
        End Set
    End Property

Private _FileName As String = ""
Public Property FileName() As String
Get
Return _FileName
End Get
Set(ByVal Value As String)
_FileName = value
End Set
End Property

Private _Title As String = ""
Public Property Title() As String
Get
Return _Title
End Get
Set(ByVal Value As String)
_Title = value
End Set
End Property

Private _Description As String = ""
Public Property Description() As String
Get
Return _Description
End Get
Set(ByVal Value As String)
_Description = value
End Set
End Property

Private _ReportType As String = ""
Public Property ReportType() As String
Get
Return _ReportType
End Get
Set(ByVal Value As String)
_ReportType = value
End Set
End Property

Private _Author As String = ""
Public Property Author() As String
Get
Return _Author
End Get
Set(ByVal Value As String)
_Author = value
End Set
End Property

Private _AuthorContact As String = ""
Public Property AuthorContact() As String
Get
Return _AuthorContact
End Get
Set(ByVal Value As String)
_AuthorContact = value
End Set
End Property

Private _Viewer As String = ""
Public Property Viewer() As String
Get
Return _Viewer
End Get
Set(ByVal Value As String)
_Viewer = value
End Set
End Property

''' <summary>
''' True by default, unlike DocumentFavoriteDetails.DocumentActive, which starts False.
''' </summary>
Private _Active As Boolean = True
Public Property Active() As Boolean
Get
Return _Active
End Get
Set(ByVal Value As Boolean)
_Active = value
End Set
End Property

Public Sub New()
MyBase.New()
End Sub ' New

''' <summary>
''' reportID becomes the inherited ID. ModifiedBy and ModifiedDate come from the caller, while
''' AddedBy and AddedDate keep the base defaults of empty and the creation time. The parameters
''' share the property names, so Me. is what targets the properties.
''' </summary>
Public Sub New(ByVal reportID As Integer, ByVal folderID As Integer, ByVal fileName As String, ByVal title As String, ByVal description As String, ByVal reportType As String, ByVal author As String, ByVal authorContact As String, ByVal viewer As String, ByVal active As Boolean, ByVal modifiedBy As String, ByVal modifiedDate As DateTime)
MyBase.New()

        Me.ID = reportID
Me.FolderID = folderID
Me.FileName = fileName
Me.Title = title
Me.Description = description
Me.ReportType = reportType
Me.Author = author
Me.AuthorContact = authorContact
Me.Viewer = viewer
Me.Active = active
Me.ModifiedBy = modifiedBy
Me.ModifiedDate = modifiedDate
End Sub

End Class
