''' <summary>
''' Holds a user ID and a print mode string over DetailsBase. The two-argument constructor resets
''' the inherited ID to 0; the empty constructor leaves 0 and an empty string.
''' </summary>
Public Class ReportViewerOptionsDetails
    Inherits DetailsBase
    Private _UserID As Integer = 0
	Public Property UserID() As Integer
		Get
			Return _UserID
		End Get
		Set(ByVal value As Integer)
			_UserID = value
		End Set
	End Property
	Private _PrintMode As String = ""
	Public Property PrintMode() As String
		Get
			Return _PrintMode
		End Get
		Set(ByVal value As String)
			_PrintMode = value
		End Set
	End Property
	Public Sub New()
		
	End Sub
	
    Public Sub New(ByVal userID As Integer, ByVal printMode As String)
        ID = 0
		
        Me.UserID = userID
		Me.PrintMode = printMode
    End Sub
End Class
