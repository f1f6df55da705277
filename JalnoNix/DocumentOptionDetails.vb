''' <summary>
''' Pairs an option description with a string value for one integer ReportID, with no check on
''' either. It is filled either property by property after the empty constructor or all at once
''' through the three-argument one.
''' </summary>
Public Class DocumentOptionDetails
    Inherits DetailsBase

    Private _ReportID As Integer
    Private _OptionDescription As String
    Private _OptionValue As String

    Property ReportID() As Integer
        Get
            Return _ReportID
        End Get
        Set(ByVal Value As Integer)
            _ReportID = Value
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
    ''' Sets only the three option fields; the inherited ID and the added and modified fields are
    ''' left untouched.
    ''' </summary>
    Sub New(ByVal ReportID As Integer, ByVal OptionDescription As String, ByVal OptionValue As String)
        Me.ReportID = ReportID
        Me.OptionDescription = OptionDescription
        Me.OptionValue = OptionValue
    End Sub

End Class
