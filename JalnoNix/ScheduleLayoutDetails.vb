''' <summary>
''' Holds one schedule layout record as plain data: the owning user's number, a layout name, the
''' grid layout text, a description and a default flag, plus the ID and added/modified values
''' inherited from DetailsBase. Build it empty and set properties, or pass every value to the full
''' constructor.
''' </summary>
Public Class ScheduleLayoutDetails
    Inherits DetailsBase
    Private _UserID As Integer = 0
    Public Property UserID As Integer
        Get
            Return _UserID
        End Get
        Set(Value As Integer)
            _UserID = Value
        End Set
    End Property

    ''' <summary>
    ''' Text fields start as empty strings, so an empty instance returns no Nothing unless a caller
    ''' assigns it.
    ''' </summary>
    Private _LayoutName As String = ""
    Public Property LayoutName As String
        Get
            Return _LayoutName
        End Get
        Set(Value As String)
            _LayoutName = Value
        End Set
    End Property

    Private _GridLayout As String = ""
    Public Property GridLayout As String
        Get
            Return _GridLayout
        End Get
        Set(Value As String)
            _GridLayout = Value
        End Set
    End Property

    Private _Description As String = ""
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(Value As String)
            _Description = Value
        End Set
    End Property

    Private _DefaultLayout As Boolean = False
    Public Property DefaultLayout As Boolean
        Get
            Return _DefaultLayout
        End Get
        Set(Value As Boolean)
            _DefaultLayout = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' VB ignores case, so each unqualified name on the right reads the parameter, while Me.
    ''' selects the property.
    ''' </summary>
    Public Sub New(ID As Integer, userID As Integer, layoutName As String, gridLayout As String, description As String,
               defaultLayout As Boolean, addedBy As String, addedDate As DateTime, modifiedBy As String, modifiedDate As DateTime)
        Me.ID = ID
        Me.UserID = UserID
        Me.LayoutName = LayoutName
        Me.GridLayout = GridLayout
        Me.Description = Description
        Me.DefaultLayout = DefaultLayout
        Me.AddedBy = AddedBy
        Me.AddedDate = AddedDate
        Me.ModifiedBy = ModifiedBy
        Me.ModifiedDate = ModifiedDate
    End Sub
End Class
