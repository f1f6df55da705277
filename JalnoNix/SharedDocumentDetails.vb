''' <summary>
''' Links a shared document to its folder through two integer IDs. ModifiedBy and ModifiedDate are
''' not declared here, so they come from the DetailsBase base class and are set alongside the IDs.
''' </summary>
Public Class SharedDocumentDetails
    Inherits DetailsBase

#Region "Constructors"
    ''' <summary>
    ''' Leaves both IDs at 0 and does not touch the inherited ModifiedBy and ModifiedDate.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal DocumentID As Integer, ByVal FolderID As Integer, ByVal ModifiedBy As String, ByVal ModifiedDate As Date)
        Me.DocumentID = DocumentID
        Me.FolderID = FolderID
        Me.ModifiedBy = ModifiedBy
        Me.ModifiedDate = ModifiedDate
    End Sub
#End Region

#Region "Private Properties"
    Private _DocumentID As Integer
    Private _FolderID As Integer
#End Region

#Region "Public Properties"
    Property DocumentID() As Integer
        Get
            Return _DocumentID
        End Get
        Set(ByVal Value As Integer)
            _DocumentID = Value
        End Set
    End Property
    Property FolderID() As Integer
        Get
            Return _FolderID
        End Get
        Set(ByVal Value As Integer)
            _FolderID = Value
        End Set
    End Property
#End Region
End Class
