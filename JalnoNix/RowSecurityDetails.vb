''' <summary>
''' Describes one row-level filter rule that ties a role and a folder to a table, column, operator
''' and value, all stored as plain integers and strings over DetailsBase. Unlike the other value
''' constructors in this document, the seven-argument constructor takes ID from its first argument
''' instead of resetting it to 0. No constructor sets Folder or Role, so they stay empty until
''' assigned.
''' </summary>
Public Class RowSecurityDetails
    Inherits DetailsBase
    Private _RoleID As Integer = 0
	Public Property RoleID() As Integer
		Get
			Return _RoleID
		End Get
		Set(ByVal value As Integer)
			_RoleID = value
		End Set
	End Property
	Private _FolderID As Integer = 0
	Public Property FolderID() As Integer
		Get
			Return _FolderID
		End Get
		Set(ByVal value As Integer)
			_FolderID = value
		End Set
	End Property
	Private _Table As String = ""
	''' <summary>
	''' The square brackets only escape the identifier; callers refer to the property as Table
	''' without them.
	''' </summary>
	Public Property [Table]() As String
		Get
			Return _Table
		End Get
		Set(ByVal value As String)
			_Table = value
		End Set
	End Property
	Private _Column As String = ""
	Public Property [Column]() As String
		Get
			Return _Column
		End Get
		Set(ByVal value As String)
			_Column = value
		End Set
	End Property
	Private _RowOperator As String = ""
	Public Property [RowOperator]() As String
		Get
			Return _RowOperator
		End Get
		Set(ByVal value As String)
			_RowOperator = value
		End Set
	End Property
	Private _Value As String = ""
	Public Property [Value]() As String
		Get
			Return _Value
		End Get
		Set(ByVal value As String)
			_Value = value
		End Set
	End Property
	Private _Folder As String = ""
	Public Property [Folder]() As String
		Get
			Return _Folder
		End Get
		Set(ByVal value As String)
			_Folder = value
		End Set
	End Property
	Private _Role As String = ""
	Public Property [Role]() As String
		Get
			Return _Role
		End Get
		Set(ByVal value As String)
			_Role = value
		End Set
	End Property
	Public Sub New()
		
	End Sub
	
    Public Sub New(ByVal rowID As Integer, ByVal roleID As Integer, ByVal folderID As Integer, ByVal table As String, ByVal column As String, ByVal rowOperator As String, ByVal value As String)
        Me.ID = rowID
		Me.RoleID = roleID
		Me.FolderID = folderID
		Me.Table = table
		Me.Column = column
		Me.RowOperator = rowOperator
		' The value parameter hides the Value property, so Me. is required here to reach the
		' property.
		Me.Value = value
    End Sub
End Class
