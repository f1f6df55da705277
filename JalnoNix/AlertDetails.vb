' Holds one alert record in memory: the job ID it belongs to, a selection value, an alert operator
' and a receiver e-mail address, plus the key and audit fields inherited from DetailsBase.
' Properties store values unchanged, with no checks, and the string fields start as Nothing.
Imports System

Public Class AlertDetails
    Inherits DetailsBase

Private _JobID As Integer
    Public Property JobID() As Integer
        Get
            Return _JobID
        End Get
        Set(ByVal Value As Integer)
            _JobID = Value
        End Set
    End Property

Private _SelectionValue As String
    Public Property SelectionValue() As String
        Get
            Return _SelectionValue
        End Get
        Set(ByVal Value As String)
            _SelectionValue = Value
        End Set
    End Property

Private _ReceiverEmail As String
    Public Property ReceiverEmail() As String
        Get
            Return _ReceiverEmail
        End Get
        Set(ByVal Value As String)
            _ReceiverEmail = Value
        End Set
    End Property

Private _AlertOperator As String
    Public Property AlertOperator() As String
        Get
            Return _AlertOperator
        End Get
        Set(ByVal Value As String)
            _AlertOperator = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub ' New

    ''' <summary>
    ''' The first argument becomes the inherited ID. The audit fields are left at their DetailsBase
    ''' defaults, which are empty names and the creation time.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal jobID As Integer, ByVal selectionValue As String, ByVal receiverEmail As String, ByVal alertOperator As String)
        MyBase.New()

        Me.ID = ID
        Me.JobID = jobID
        Me.SelectionValue = selectionValue
        Me.ReceiverEmail = receiverEmail
        Me.AlertOperator = alertOperator
    End Sub

End Class
