' Stores one option for a job as a job ID plus description and value strings; it only assigns,
' with no lookup or conversion of OptionValue.
Option Explicit On

Public Class ScheduleOptionDetails
    Inherits DetailsBase

#Region " Properties "

    ''' <summary>
    ''' No field here has an initializer, so after the parameterless constructor JobID is 0 and both
    ''' strings are Nothing.
    ''' </summary>
    Private _JobID As Integer
    Public Property JobID() As Integer
        Get
            Return _JobID
        End Get
        Set(ByVal Value As Integer)
            _JobID = Value
        End Set
    End Property

    Private _OptionDescription As String
    Public Property OptionDescription() As String
        Get
            Return _OptionDescription
        End Get
        Set(ByVal Value As String)
            _OptionDescription = Value
        End Set
    End Property

    Private _OptionValue As String
    Public Property OptionValue() As String
        Get
            Return _OptionValue
        End Get
        Set(ByVal Value As String)
            _OptionValue = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The parameter names match the property names exactly, so the Me prefix is what makes these
    ''' lines assign to the properties.
    ''' </summary>
    Public Sub New(ByVal JobID As Integer, ByVal OptionDescription As String, ByVal OptionValue As String)

        Me.JobID = JobID
        Me.OptionDescription = OptionDescription
        Me.OptionValue = OptionValue

    End Sub

#End Region

End Class
