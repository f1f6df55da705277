Public Class ParameterCollection
    Implements IEnumerable

    'I've used a hashtable for the internal data store because it provides O(1) lookups for the Item property, which makes
    'accessing the item by name reasonably fast. However, one drawback is that iterating over the table is not guaranteed to
    'be in any argument specific order.

    Private m_ParameterList As New Hashtable
    ''' <summary>
    ''' Returns Nothing for an unknown name. Lookup is case-sensitive, since the Hashtable uses its
    ''' default comparer.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Name As String) As Parameter
        Get
            Item = CType(m_ParameterList.Item(Name), Parameter)
        End Get
    End Property

    Private m_JobId As Integer

    Public Sub Add(ByVal JobId As Integer, ByVal Name As String, ByVal Value As String, ByVal IncludeValue As Integer, ByVal dateToken As Boolean)
        m_JobId = JobId
        ' Repeated rows for the same name become extra values of one Parameter. DateToken is
        ' overwritten each time, so the last row decides it.
        If m_ParameterList.ContainsKey(Name) Then
            Dim m_Parameter As Parameter = Me.Item(Name)
            m_Parameter.AddValue(Value)
            m_Parameter.AddIncludeValue(IncludeValue)
            m_Parameter.DateToken = dateToken
        Else
            Dim m_Parameter As New Parameter(JobId, Name)
            m_Parameter.AddValue(Value)
            m_Parameter.AddIncludeValue(IncludeValue)
            m_ParameterList.Add(Name, m_Parameter)
            m_Parameter.DateToken = dateToken
        End If
    End Sub
    Public Sub GetFromDB(ByVal JobId As Integer)
        ' ORDER BY ParameterID fixes the order of values within each parameter. It does not fix
        ' the order in which the collection enumerates parameters.
        Dim DR As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader("SELECT * FROM ScheduleParameters WHERE JobID = " & CStr(JobId) & " ORDER BY ParameterID")
        Do While DR.Read
            ' A NULL IncludeValue or DateToken makes the conversion throw. A NULL name or value
            ' becomes an empty string.
            Add(JobId, DR.Item("ParameterName").ToString, DR.Item("ParameterValue").ToString, Convert.ToInt32(DR.Item("IncludeValue")), CBool(DR.Item("DateToken")))
        Loop
        DR.Close()
    End Sub
    ''' <summary>
    ''' Enumerates Parameter objects, not key/value pairs.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_ParameterList.Values.GetEnumerator
    End Function

End Class
