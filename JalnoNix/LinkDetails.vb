' Holds one hyperlink and its description, both starting empty, with the inherited ID and audit
' fields.
Imports System

Public Class LinkDetails
    Inherits DetailsBase

Private _HyperLink As String = ""
Public Property HyperLink() As String
Get
Return _HyperLink
End Get
Set(ByVal Value As String)
_HyperLink = value
End Set
End Property

Private _LinkDescription As String = ""
Public Property LinkDescription() As String
Get
Return _LinkDescription
End Get
Set(ByVal Value As String)
_LinkDescription = value
End Set
End Property

Public Sub New()
MyBase.New()
End Sub ' New

''' <summary>
''' ID comes from the caller, and the audit fields keep their base defaults.
''' </summary>
Public Sub New(ByVal ID As Integer, ByVal hyperLink As String, ByVal linkDescription As String)
MyBase.New()

Me.ID = ID
        Me.HyperLink = hyperLink
        Me.LinkDescription = linkDescription
End Sub

End Class
