' Loads every row of the ScheduleGroups table into an in-memory list that callers enumerate.
' GetFromDB runs the query through SQLHelper and passes the open reader to LoadFromDataReader.
' That method builds one ScheduleGroup per row and appends it with Add, and GetFromDB then closes
' the reader. Rows arrive ordered by GroupDescription, so enumeration follows that order. The list
' is never cleared first, so a second GetFromDB call appends another full copy of the table.
Imports System.Data.OleDb

''' <summary>
''' Count, IsSynchronized and SyncRoot pass straight through to the inner ArrayList, so locking on
''' SyncRoot guards the same list that Add writes to.
''' </summary>
Public Class ScheduleGroupCollection : Implements ICollection

	' ArrayList to hold the ScheduleGroup objects
	Private _ScheduledGroups As ArrayList = New ArrayList()

	' Implement ICollection.Count
	Public ReadOnly Property Count() As Integer Implements ICollection.Count
		Get
			Return _ScheduledGroups.Count
		End Get
	End Property

	' Implement ICollection.IsSynchronized
	Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
		Get
			Return _ScheduledGroups.IsSynchronized
		End Get
	End Property

	' Implement ICollection.CopyTo
	Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
		' Throws on every call, whatever the arguments, so items can only be read out through
		' GetEnumerator.
		Throw New Exception("This method is not supported in this implementation")
	End Sub

	' Implement ICollection.SyncRoot
	Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
		Get
			Return _ScheduledGroups.SyncRoot
		End Get
	End Property

	' Public method to add to collection
	Public Sub Add(ByVal ScheduleGroup As ScheduleGroup)
		' There is no null or duplicate check, and the order of insertion is the order of
		' enumeration.
		_ScheduledGroups.Add(ScheduleGroup)
	End Sub

	' Gets the values for the provider instance from
	' the database
	Public Sub GetFromDB()

		Dim dataReader As OleDbDataReader = SQLHelper.GetDataReader("SELECT ScheduleGroups.* FROM ScheduleGroups " + _
               "ORDER BY GroupDescription ")

		Me.LoadFromDataReader(dataReader)

		dataReader.Close()
	End Sub

	' Implement IEnumerable.GetEnumerator
	Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
		' Hands out the live ArrayList's enumerator, so calling Add during a For Each over this
		' collection makes the next step of the loop throw.
		Return _ScheduledGroups.GetEnumerator()
	End Function

	' Load the values from the DB
	Private Sub LoadFromDataReader(ByVal DataReader As OleDbDataReader)
		Dim ScheduleGroup As ScheduleGroup

		Do While DataReader.Read()

			ScheduleGroup = New ScheduleGroup()
			ScheduleGroup.GroupID = CInt(DataReader.Item("GroupID"))

			If Not IsDBNull(DataReader.Item("GroupDescription")) Then
				ScheduleGroup.GroupDescription = DataReader.Item("GroupDescription").ToString()
			End If

			If Not IsDBNull(DataReader.Item("RoleID")) Then
				ScheduleGroup.RoleID = CInt(DataReader.Item("RoleID"))
			End If

			If Not IsDBNull(DataReader.Item("FrequencyID")) Then

				ScheduleGroup.FrequencyID = CInt(DataReader.Item("FrequencyID"))

				' See if the frequency is monthly
				If ScheduleGroup.FrequencyID = ScheduleGroup.Frequency.Monthly Or ScheduleGroup.FrequencyID = ScheduleGroup.Frequency.Quarterly Then

					If Not IsDBNull(DataReader.Item("MonthlyType")) Then
						ScheduleGroup.MonthlyTypeID = CType(DataReader.Item("MonthlyType"), ScheduleGroup.MonthlyType)
					Else
						ScheduleGroup.MonthlyTypeID = ScheduleGroup.MonthlyType.SpecificDay
					End If

					If Not IsDBNull(DataReader.Item("MonthlyDay")) Then
						ScheduleGroup.MonthlyDay = CInt(DataReader.Item("MonthlyDay"))
					Else
						ScheduleGroup.MonthlyDay = 0
					End If

					If Not IsDBNull(DataReader.Item("VariableInterval")) Then
						ScheduleGroup.VariableIntervalID = CType(DataReader.Item("VariableInterval"), ScheduleGroup.VariableInterval)
					Else
						ScheduleGroup.VariableIntervalID = ScheduleGroup.VariableInterval.First
					End If

                       If Not IsDBNull(DataReader.Item("VariableTarget")) Then
                           ScheduleGroup.VariableTargetID = CType(DataReader.Item("VariableTarget"), ScheduleGroup.VariableTarget)
                       Else
                           ScheduleGroup.VariableTargetID = ScheduleGroup.VariableTarget.Sunday
                       End If

                   End If

			End If

			If Not IsDBNull(DataReader.Item("StartDate")) Then
				ScheduleGroup.StartDate = CDate(DataReader.Item("StartDate"))
			End If

			If Not IsDBNull(DataReader.Item("EndDate")) Then
				ScheduleGroup.EndDate = CDate(DataReader.Item("EndDate"))
			End If

			If Not IsDBNull(DataReader.Item("StartTimeHour")) Then
				ScheduleGroup.StartTimeHour = CInt(DataReader.Item("StartTimeHour"))
			End If

			If Not IsDBNull(DataReader.Item("StartTimeMinute")) Then
				ScheduleGroup.StartTimeMinute = CInt(DataReader.Item("StartTimeMinute"))
			End If

			If Not IsDBNull(DataReader.Item("StartTimeAmPm")) Then
				ScheduleGroup.StartTimeAmPm = DataReader.Item("StartTimeAmPm").ToString()
			End If

			If Not IsDBNull(DataReader.Item("LastExecutionDate")) Then
				ScheduleGroup.LastExecutionDate = CDate(DataReader.Item("LastExecutionDate"))
			End If

			ScheduleGroup.IsEmailReport = CBool(DataReader.Item("IsEmailReport"))

			If Not IsDBNull(DataReader.Item("SendMailTo")) Then
				ScheduleGroup.SendMailTo = DataReader.Item("SendMailTo").ToString()
			End If

			If Not IsDBNull(DataReader.Item("MailFrom")) Then
				ScheduleGroup.MailFrom = DataReader.Item("MailFrom").ToString()
			End If

			If Not IsDBNull(DataReader.Item("MailSubject")) Then
				ScheduleGroup.MailSubject = DataReader.Item("MailSubject").ToString()
			End If

			If Not IsDBNull(DataReader.Item("MailBody")) Then
				ScheduleGroup.MailBody = DataReader.Item("MailBody").ToString()
			End If

			If Not IsDBNull(DataReader.Item("DaysToRun")) Then
				ScheduleGroup.DaysToRun = DataReader.Item("DaysToRun").ToString()
			End If

			' The column IsOutputMerged feeds the property MergeOutput; because the names differ,
			' a rename on either side must keep this mapping.
			ScheduleGroup.MergeOutput = CBool(DataReader.Item("IsOutputMerged"))

               ScheduleGroup.UseEachUserInRole = CBool(DataReader.Item("UseEachUserInRole"))

               Me.Add(ScheduleGroup)

		Loop

	End Sub

End Class
