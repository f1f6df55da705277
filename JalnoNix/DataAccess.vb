' Abstract base for data providers. It keeps a connection string for derived classes and wraps the
' execute calls on a command they have already prepared. None of the wrappers opens or closes a
' connection, so the command's connection must already be open.
Imports System.Data
Imports System.Data.Common

''' <summary>
''' Concrete classes implement the DataAccess object. This object contains common
''' features that all providers are required to have.
''' </summary>
Public MustInherit Class DataAccess
	Private _connectionString As String

	Protected Sub New()
		_connectionString = ""
	End Sub

	Protected Property ConnectionString() As String
		Get
			Return _connectionString
		End Get
		Set(ByVal Value As String)
			_connectionString = Value
		End Set
	End Property

#Region "ADO.NET methods"

	Protected Function ExecuteNonQuery(ByVal cmd As DbCommand) As Integer
		Return cmd.ExecuteNonQuery()
	End Function

	Protected Function ExecuteReader(ByVal cmd As DbCommand) As IDataReader
		' Default behavior leaves the connection open after the reader closes, so the caller must
		' close both.
		Return ExecuteReader(cmd, CommandBehavior.Default)
	End Function

	Protected Function ExecuteReader(ByVal cmd As DbCommand, ByVal behavior As CommandBehavior) As IDataReader
		Return cmd.ExecuteReader(behavior)
	End Function

       Protected Function ExecuteScalar(ByVal cmd As DbCommand) As Object
           Return cmd.ExecuteScalar()
       End Function

#End Region

   End Class
