''' <summary>
''' Records a system name and a return URL as strings, together with the inherited ID and the added
''' and modified audit fields, so one object carries a full row of these values.
''' </summary>
Public Class TrustedSystemDetails
    Inherits DetailsBase

#Region "Fields"

    Private _SystemName As String
    Private _ReturnURL As String

#End Region

#Region "Properties"

    Public Property SystemName() As String
        Get
            Return _SystemName
        End Get
        Set(ByVal Value As String)
            _SystemName = Value
        End Set
    End Property

    Public Property ReturnURL() As String
        Get
            Return _ReturnURL
        End Get
        Set(ByVal Value As String)
            _ReturnURL = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    Sub New()

    End Sub

    ''' <summary>
    ''' Unlike the folder and option classes, this constructor fills the inherited ID and both the
    ''' added and the modified pairs. The Me. prefix sends each value to the property rather than
    ''' back to the same-named parameter.
    ''' </summary>
    Sub New(ByVal ID As Integer, ByVal systemName As String, ByVal returnURL As String, ByVal addedBy As String, ByVal addedDate As Date, ByVal modifiedBy As String, ByVal modifiedDate As Date)
        Me.ID = ID
        Me.SystemName = systemName
        Me.ReturnURL = returnURL
        Me.AddedBy = addedBy
        Me.AddedDate = addedDate
        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate
    End Sub

#End Region

End Class
