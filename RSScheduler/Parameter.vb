' Holds one named parameter of a job in two parallel lists. Each AddValue call paired with an
' AddIncludeValue call adds a value string and its integer include flag at the same index.
Imports System
Public Class Parameter

    Private m_JobId As Integer
    Public Property JobId() As Integer
        Get
            Return m_JobId
        End Get
        Set(ByVal value As Integer)
            m_JobId = value
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Values and IncludeValue return the live lists, so callers can change them directly. Index i
    ''' of one list matches index i of the other only while both are always added to together.
    ''' </summary>
    Private m_Values As New ArrayList
    Public ReadOnly Property Values() As ArrayList
        Get
            Return m_Values
        End Get
    End Property

    Private m_IncludeValue As New ArrayList
    Public ReadOnly Property IncludeValue() As ArrayList
        Get
            Return m_IncludeValue
        End Get
    End Property

    Public Property DateToken As Boolean

    Public Sub New(ByVal JobId As Integer, ByVal Name As String)
        m_JobId = JobId
        m_Name = Name
    End Sub
    Public Sub AddValue(ByVal Value As String)

        m_Values.Add(Value)
    End Sub
    Public Sub AddIncludeValue(ByVal IncludeValue As Integer)
        m_IncludeValue.Add(IncludeValue)
    End Sub

End Class
