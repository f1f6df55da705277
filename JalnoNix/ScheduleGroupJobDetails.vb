' Stores a group ID paired with a job ID, both defaulting to 0, alongside the members inherited
' from DetailsBase; no logic runs beyond assignment.
Option Explicit On

Public Class ScheduleGroupJobDetails
    Inherits DetailsBase

#Region " Properties "

    Private _GroupID As Integer = 0
    Public Property GroupID() As Integer
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Integer)
            _GroupID = Value
        End Set
    End Property

    Private _JobID As Integer = 0
    Public Property JobID() As Integer
        Get
            Return _JobID
        End Get
        Set(ByVal Value As Integer)
            _JobID = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()

        GroupID = 0
        JobID = 0

    End Sub

    Public Sub New(ByVal groupID As Integer, ByVal jobID As Integer)

        ' Me is required because VB names ignore case, so groupID hides GroupID and a bare
        ' assignment would only copy the parameter onto itself.
        Me.GroupID = groupID
        Me.JobID = jobID

    End Sub

#End Region

End Class
