''' <summary>
''' Holds an option description and a string value for one integer UserID. It has the same shape as
''' the report option class but is keyed by user, and values are stored as given with no parsing.
''' </summary>
Public Class UserOptionDetails
    Inherits DetailsBase

    Private _UserID As Integer
    Private _OptionDescription As String
    Private _OptionValue As String

    Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property

    Property OptionDescription() As String
        Get
            Return _OptionDescription
        End Get
        Set(ByVal Value As String)
            _OptionDescription = Value
        End Set
    End Property

    Property OptionValue() As String
        Get
            Return _OptionValue
        End Get
        Set(ByVal Value As String)
            _OptionValue = Value
        End Set
    End Property

    Sub New()

    End Sub

    ''' <summary>
    ''' The parameters share the property names, so the Me. prefix is needed to reach the properties
    ''' instead of the parameters.
    ''' </summary>
    Sub New(ByVal UserID As Integer, ByVal OptionDescription As String, ByVal OptionValue As String)
        Me.UserID = UserID
        Me.OptionDescription = OptionDescription
        Me.OptionValue = OptionValue
    End Sub

End Class
