''' <summary>
''' Pairs one integer UserID with one integer ReportID, plus the inherited modifier name and date,
''' as a single record of data with no checks.
''' </summary>
Public Class UserDocumentSecurityDetails
    Inherits DetailsBase

#Region "Fields"

    Private _UserID As Integer
    Private _ReportID As Integer

#End Region

#Region "Properties"

    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property

    Public Property ReportID() As Integer
        Get
            Return _ReportID
        End Get
        Set(ByVal Value As Integer)
            _ReportID = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    Sub New()

    End Sub

    ''' <summary>
    ''' Sets the pair and the modified fields only; the inherited ID and the added fields are left
    ''' untouched.
    ''' </summary>
    Sub New(ByVal UserID As Integer, ByVal ReportID As Integer, ByVal ModifiedBy As String, ByVal ModifiedDate As Date)
        Me.UserID = UserID
        Me.ReportID = ReportID
        Me.ModifiedBy = ModifiedBy
        Me.ModifiedDate = ModifiedDate
    End Sub

#End Region

End Class
