''' <summary>
''' Links a report to a database connection by their IDs, with a connection index and an optional
''' report title, all held as plain get/set properties over DetailsBase. The two value constructors
''' differ only in whether ReportTitle is set, and both reset the inherited ID to 0.
''' </summary>
Public Class ReportDatabaseConnectionDetails
    Inherits DetailsBase
    Private _ReportID As Integer = 0
	Public Property ReportID() As Integer
		Get
			Return _ReportID
		End Get
		Set(ByVal value As Integer)
			_ReportID = value
		End Set
	End Property
	Private _ConnectionID As Integer = 0
	Public Property ConnectionID() As Integer
		Get
			Return _ConnectionID
		End Get
		Set(ByVal value As Integer)
			_ConnectionID = value
		End Set
	End Property
	Private _ConnectionIndex As Integer = 0
	Public Property ConnectionIndex() As Integer
		Get
			Return _ConnectionIndex
		End Get
		Set(ByVal value As Integer)
			_ConnectionIndex = value
		End Set
	End Property
	''' <summary>
	''' Stays an empty string when the three-argument constructor is used.
	''' </summary>
	Private _ReportTitle As String = ""
	Public Property ReportTitle() As String
		Get
			Return _ReportTitle
		End Get
		Set(ByVal value As String)
			_ReportTitle = value
		End Set
	End Property
	Public Sub New()
		
	End Sub
	
    Public Sub New(ByVal reportID As Integer, ByVal connectionID As Integer, ByVal connectionIndex As Integer)
        ' As in the four-argument overload, ID is forced to 0 whatever it held before.
        ID = 0
		
        Me.ReportID = reportID
		Me.ConnectionID = connectionID
		Me.ConnectionIndex = connectionIndex
    End Sub
	
	Public Sub New(ByVal reportID As Integer, ByVal connectionID As Integer, ByVal connectionIndex As Integer, ByVal reportTitle As String)
		ID = 0
		
		Me.ReportID = reportID
		Me.ConnectionID = connectionID
		Me.ConnectionIndex = connectionIndex
		Me.ReportTitle = reportTitle
	End Sub
	
End Class
