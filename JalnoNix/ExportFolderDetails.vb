' Holds one export folder path with its ID and audit fields.
Imports System

Public Class ExportFolderDetails
	Inherits DetailsBase

	''' <summary>
	''' There is no default, so this is Nothing after the empty constructor.
	''' </summary>
	Private _FolderPath As String
	Public Property FolderPath() As String
		Get
			Return _FolderPath
		End Get
		Set(ByVal Value As String)
			_FolderPath = Value
		End Set
	End Property

	Public Sub New()
	End Sub	'New

	''' <summary>
	''' Sets all four inherited audit fields from the caller, replacing the base defaults.
	''' </summary>
	Public Sub New(ByVal ID As Integer, ByVal folderPath As String, ByVal addedBy As String, ByVal addedDate As System.DateTime, ByVal modifiedBy As String, ByVal modifiedDate As System.DateTime)
		Me.ID = ID
		Me.FolderPath = folderPath
		Me.AddedBy = addedBy
		Me.AddedDate = addedDate
		Me.ModifiedBy = modifiedBy
		Me.ModifiedDate = modifiedDate
	End Sub

End Class
