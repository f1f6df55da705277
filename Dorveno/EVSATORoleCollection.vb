Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Data.OleDb

''' <summary>
''' Every loader appends to the current list and never clears it. Calling two loaders on one
''' instance keeps the rows from both, and a role that both return appears twice.
''' </summary>
Public Class EVSATORoleCollection : Implements ICollection

	Private ReadOnly m_RoleList As New ArrayList

	Public Enum RoleType
		SuperUser
		Administrator
		Publisher
		Scheduler
	End Enum

	''' <summary>
	''' Property accessor for the total number of roles in the collection.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
		Get
			Return (Me.m_RoleList.Count)
		End Get
	End Property

	''' <summary>
	''' Property accessor that indicates whether access to the collection is synchronized.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
		Get
			Return (Me.m_RoleList.IsSynchronized)
		End Get
	End Property

	''' <summary>
	''' Property accessor that indicates the object to use for synchronising.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
		Get
			Return (Me.m_RoleList.SyncRoot)
		End Get
	End Property

	''' <summary>
	''' Copies the complete collection to compatible one-dimensional array, starting at the specifies index of the 
	''' target array.
	''' </summary>
	''' <param name="array"></param>
	''' <param name="index"></param>
	''' <remarks></remarks>
	Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
		' CopyTo always throws, so callers must walk the collection with For Each rather than copy
		' it through ICollection.
		Throw New Exception("This method is not supported in this implementation")
	End Sub

	''' <summary>
	''' Returns an enumerator to the entire collection.
	''' </summary>
	''' <remarks></remarks>
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return (Me.m_RoleList.GetEnumerator)
	End Function

	''' <summary>
	''' Add a new role to the list.
	''' </summary>
	''' <param name="RoleID"></param>
	''' <param name="Role"></param>
	''' <param name="Description"></param>
	''' <param name="IsSuperUser"></param>
	''' <param name="IsAdministrator"></param>
	''' <param name="IsPublisher"></param>
	''' <param name="IsScheduler"></param>
	''' <remarks></remarks>
	Public Sub Add(ByVal RoleID As Integer, ByVal Role As String, ByVal Description As String, ByVal IsSuperUser As Boolean, ByVal IsAdministrator As Boolean, ByVal IsPublisher As Boolean, ByVal IsScheduler As Boolean)

		Dim objRole As EVSATORole

		objRole = New EVSATORole(RoleID, Role, Description, IsSuperUser, IsAdministrator, IsPublisher, IsScheduler)
		Me.m_RoleList.Add(objRole)

	End Sub

	''' <summary>
	''' Select a specific role type from the database. This can be based on the following properties:
	'''		1. SuperUser
	'''		2. Administrator
	'''		3. Publisher
	'''		4. Scheduler
	''' </summary>
	''' <param name="iRoleType"></param>
	''' <remarks></remarks>
	Public Sub GetFromDB(ByVal iRoleType As EVSATORoleCollection.RoleType)

		Dim Reader As OleDbDataReader
		Dim SQL As String

		Dim RoleID As Integer
		Dim Role As String
		Dim Description As String
		Dim IsSuperUser As Boolean
		Dim IsAdministrator As Boolean
		Dim IsPublisher As Boolean
		Dim IsScheduler As Boolean

		' The trailing space is needed because a WHERE clause is appended directly after it.
		SQL = "SELECT * FROM Roles "

		RoleID = 0
		Role = ""
		Description = ""
		IsSuperUser = False
		IsAdministrator = False
		IsPublisher = False
		IsScheduler = False

		' A value outside the four members adds no WHERE clause, so every role is loaded. There is
		' no ORDER BY here, so rows come back in whatever order the database returns them.
		Select Case iRoleType

			Case EVSATORoleCollection.RoleType.SuperUser
				' The boolean literal comes from DBColumnData.FormatBoolean, so the comparison
				' text is built the same way as everywhere else in these queries.
				SQL = SQL & String.Format("WHERE SuperUser = {0} ", DBColumnData.FormatBoolean(True))

			Case EVSATORoleCollection.RoleType.Administrator
				SQL = SQL & String.Format("WHERE Administrator = {0} ", DBColumnData.FormatBoolean(True))

			Case EVSATORoleCollection.RoleType.Publisher
				SQL = SQL & String.Format("WHERE Publisher = {0} ", DBColumnData.FormatBoolean(True))

			Case EVSATORoleCollection.RoleType.Scheduler
				SQL = SQL & String.Format("WHERE Scheduler = {0} ", DBColumnData.FormatBoolean(True))

		End Select

		Reader = SQLHelper.GetDataReader(SQL)

		' CInt, CStr and CBool throw on DBNull, so RoleID, Role and the four flag columns must be
		' non-null. Only Description is tested for DBNull.
		Do While Reader.Read
			RoleID = CInt(Reader.Item("RoleID"))
			Role = CStr(Reader.Item("Role"))
			If Not IsDBNull(Reader.Item("Description")) Then Description = CStr(Reader.Item("Description")) Else Description = ""
			IsSuperUser = CBool(Reader.Item("SuperUser"))
			IsAdministrator = CBool(Reader.Item("Administrator"))
			IsPublisher = CBool(Reader.Item("Publisher"))
			IsScheduler = CBool(Reader.Item("Scheduler"))
			Me.Add(RoleID, Role, Description, IsSuperUser, IsAdministrator, IsPublisher, IsScheduler)
		Loop
		Reader.Close()

	End Sub

	''' <summary>
	''' Select all roles from the database. 
	''' </summary>
	''' <remarks></remarks>
	Public Sub GetFromDB()

		Dim Reader As OleDbDataReader
		Dim SQL As String

		Dim RoleID As Integer
		Dim Role As String
		Dim Description As String
		Dim IsSuperUser As Boolean
		Dim IsAdministrator As Boolean
		Dim IsPublisher As Boolean
		Dim IsScheduler As Boolean

		' Only this loader sorts, by Role name.
		SQL = "SELECT * FROM Roles ORDER BY Role"

		RoleID = 0
		Role = ""
		Description = ""
		IsSuperUser = False
		IsAdministrator = False
		IsPublisher = False
		IsScheduler = False

		Reader = SQLHelper.GetDataReader(SQL)
		Do While Reader.Read
			RoleID = CInt(Reader.Item("RoleID"))
			Role = CStr(Reader.Item("Role"))
			If Not IsDBNull(Reader.Item("Description")) Then Description = CStr(Reader.Item("Description")) Else Description = ""
			IsSuperUser = CBool(Reader.Item("SuperUser"))
			IsAdministrator = CBool(Reader.Item("Administrator"))
			IsPublisher = CBool(Reader.Item("Publisher"))
			IsScheduler = CBool(Reader.Item("Scheduler"))
			Me.Add(RoleID, Role, Description, IsSuperUser, IsAdministrator, IsPublisher, IsScheduler)
		Loop
		Reader.Close()

	End Sub

	''' <summary>
	''' Get all of the roles to which a specific user has been assigned.
	''' </summary>
	''' <param name="UserID"></param>
	''' <remarks></remarks>
	Public Sub GetAssignedRoles(ByVal UserID As Integer)

		Dim Reader As OleDbDataReader
		Dim SQL As String

		Dim RoleID As Integer
		Dim Role As String
		Dim Description As String
		Dim IsSuperUser As Boolean
		Dim IsAdministrator As Boolean
		Dim IsPublisher As Boolean
		Dim IsScheduler As Boolean

		RoleID = 0
		Role = ""
		Description = ""
		IsSuperUser = False
		IsAdministrator = False
		IsPublisher = False
		IsScheduler = False

		' UserID is an Integer, so it is inlined as digits only. Each matching UserRoles row adds
		' one entry, so duplicate assignments give duplicate roles.
		SQL = String.Format("SELECT Roles.* FROM Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID WHERE UserRoles.UserID = {0}", UserID)

		Reader = SQLHelper.GetDataReader(SQL)
		Do While Reader.Read
			RoleID = CInt(Reader.Item("RoleID"))
			Role = CStr(Reader.Item("Role"))
			If Not IsDBNull(Reader.Item("Description")) Then Description = CStr(Reader.Item("Description")) Else Description = ""
			IsSuperUser = CBool(Reader.Item("SuperUser"))
			IsAdministrator = CBool(Reader.Item("Administrator"))
			IsPublisher = CBool(Reader.Item("Publisher"))
			IsScheduler = CBool(Reader.Item("Scheduler"))
			Me.Add(RoleID, Role, Description, IsSuperUser, IsAdministrator, IsPublisher, IsScheduler)
		Loop
		Reader.Close()

	End Sub

	''' <summary>
	''' Get the administrator roles (if any) that a user is assigned to within a given folder id. This method is 
	''' used by the publish processing to determine the email address that will appear in the FROM field of any 
	''' emails that are sent.
	''' </summary>
	''' <param name="UserID"></param>
	''' <param name="FolderID"></param>
	''' <remarks></remarks>
	Public Sub GetAdminRolesForFolder(ByVal UserID As Integer, ByVal FolderID As Integer)

		Dim Reader As OleDbDataReader
		Dim SQL As String

		Dim RoleID As Integer
		Dim Role As String
		Dim Description As String
		Dim IsSuperUser As Boolean
		Dim IsAdministrator As Boolean
		Dim IsPublisher As Boolean
		Dim IsScheduler As Boolean

		RoleID = 0
		Role = ""
		Description = ""
		IsSuperUser = False
		IsAdministrator = False
		IsPublisher = False
		IsScheduler = False

		' Only administrator roles that the user holds and that are linked to this folder are
		' loaded. No match leaves the collection unchanged. Repeated FolderSecurity rows for the
		' same role and folder add the role once per row.
		SQL = "SELECT Roles.* FROM (Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID) " & _
					"INNER JOIN FolderSecurity ON Roles.RoleID = FolderSecurity.RoleID " & _
					"WHERE UserRoles.UserID = " & UserID & " " & _
					"AND FolderSecurity.FolderID = " & FolderID & " " & _
					"AND Roles.Administrator = " & DBColumnData.FormatBoolean(True)

		Reader = SQLHelper.GetDataReader(SQL)
		Do While Reader.Read
			RoleID = CInt(Reader.Item("RoleID"))
			Role = CStr(Reader.Item("Role"))
			If Not IsDBNull(Reader.Item("Description")) Then Description = CStr(Reader.Item("Description")) Else Description = ""
			IsSuperUser = CBool(Reader.Item("SuperUser"))
			IsAdministrator = CBool(Reader.Item("Administrator"))
			IsPublisher = CBool(Reader.Item("Publisher"))
			IsScheduler = CBool(Reader.Item("Scheduler"))
			Me.Add(RoleID, Role, Description, IsSuperUser, IsAdministrator, IsPublisher, IsScheduler)
		Loop
		Reader.Close()

	End Sub

End Class
