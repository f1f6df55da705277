' Groups report schedule parameters by name, where one name can carry several values, each paired
' with an include flag, and stores them in the ScheduleParameters table. ParameterCollection.Add
' either creates a Parameter for a new name or appends to the existing one, which keeps values and
' flags in matching positions. GetFromDB fills the collection the same way from stored rows.
' ParameterCollection.InsertIntoDb deletes the job's rows, then has each Parameter insert one row
' per value.
Imports System.Text

Public Class Parameter

#Region " Member Variables "

    Private m_JobId As Integer
    Private m_Name As String
    ''' <summary>
    ''' Values and IncludeValue are parallel lists: entry i of one pairs with entry i of the other.
    ''' </summary>
    Private m_Values As New ArrayList
    Private m_IncludeValue As New ArrayList

#End Region

#Region " Properties "

    Public Property JobId() As Integer
        Get
            Return m_JobId
        End Get
        Set(ByVal value As Integer)
            m_JobId = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    ReadOnly Property Values() As ArrayList
        Get
            Return m_Values
        End Get
    End Property

    ReadOnly Property IncludeValue() As ArrayList
        Get
            Return m_IncludeValue
        End Get
    End Property

#End Region

#Region " Constructors "

    Sub New(ByVal JobId As Integer, ByVal Name As String)
        MyBase.New()

        m_JobId = JobId
        m_Name = Name

    End Sub

#End Region

    Public Sub AddValue(ByVal Value As String)
        m_Values.Add(Value)
    End Sub

    Public Sub AddIncludeValue(ByVal IncludeValue As Integer)
        m_IncludeValue.Add(IncludeValue)
    End Sub

    ''' <summary>
    ''' Writes one row per value, taking each value's flag from the same position in m_IncludeValue.
    ''' That list must be at least as long as m_Values, or indexing it throws.
    ''' </summary>
    Public Sub InsertIntoDb()

        Dim includeThisParam As Boolean
        Dim paramValue As String

        'Add each individual parameter value to the database
        Dim i As Integer = 0
        For Each paramValue In m_Values

            ' The stored integer flag converts to True for any non-zero value, such as 1 or -1,
            ' and to False for 0.
            includeThisParam = Convert.ToBoolean(m_IncludeValue(i))
            i = i + 1

            Dim sb As New StringBuilder
            Dim DBData As New DBColumnData

            sb.Append("INSERT INTO ScheduleParameters(JobID, ParameterName, ParameterValue, IncludeValue) ")
            sb.Append("VALUES (")
            sb.Append(m_JobId)
            sb.Append(", ")
            sb.Append(DBData.FormatForSQL(m_Name))
            sb.Append(", ")
            sb.Append(DBData.FormatForSQL(paramValue))
            sb.Append(", ")
            sb.Append(DBColumnData.FormatBoolean(includeThisParam))
            sb.Append(")")

            SQLHelper.ExecuteSQLCommand(sb.ToString)

        Next

    End Sub

End Class


Public Class ParameterCollection
    Implements System.Collections.IEnumerable

    ''' <summary>
    ''' Keyed by parameter name. Hashtable enumeration does not follow insertion order, so names are
    ''' written and enumerated in no fixed order.
    ''' </summary>
    Private m_ParameterList As New Hashtable
    ''' <summary>
    ''' Holds the JobId from the most recent Add; InsertIntoDb deletes and writes under this value,
    ''' which stays 0 if Add was never called.
    ''' </summary>
    Private m_JobId As Integer

#Region " Properties "

    Public ReadOnly Property Count() As Integer
        Get
            Return m_ParameterList.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Name As String) As Parameter
        Get
            ' A name not in the table returns Nothing rather than throwing.
            Return CType(m_ParameterList.Item(Name), Parameter)
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

    Public Sub Add(ByVal JobId As Integer, ByVal Name As String, ByVal Value As String, ByVal IncludeValue As Integer)
        'Adds the parameter name to a collection of parametes


        m_JobId = JobId

        ' Add(5, "Region", "East", 1) followed by Add(5, "Region", "West", 0) gives one Parameter
        ' whose Values are East, West and whose IncludeValue entries are 1, 0.
        If m_ParameterList.ContainsKey(Name) Then
            Dim ParamValue As Parameter = Item(Name)
            ParamValue.AddValue(Value)
            ParamValue.AddIncludeValue(IncludeValue)
        Else
            Dim ParamValue As New Parameter(JobId, Name)
            ParamValue.AddValue(Value)
            ParamValue.AddIncludeValue(IncludeValue)
            m_ParameterList.Add(Name, ParamValue)
        End If

    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_ParameterList.Values.GetEnumerator
    End Function

    Public Sub InsertIntoDb()

        'first, delete existing records
        Dim sqlString As String = "DELETE FROM ScheduleParameters WHERE JobID = " & m_JobId
        ' Deleting first makes this a full replace, so rows for the job that are no longer in the
        ' collection are removed.
        SQLHelper.ExecuteSQLCommand(sqlString)

        For Each param As Parameter In Me
            param.InsertIntoDb()
        Next
    End Sub

    Public Sub GetFromDB(ByVal JobId As Integer)

        Dim sqlstring As String

        ' Ordering by ParameterID keeps each name's values in their stored order. The collection
        ' is not cleared first, so Clear must be called before reloading into a used instance.
        sqlstring = "SELECT * FROM ScheduleParameters WHERE JobID = " & JobId & " ORDER BY ParameterID"
        Dim dr As OleDb.OleDbDataReader
        dr = SQLHelper.GetDataReader(sqlstring)

        Dim paramName As String
        Dim paramValue As String
        Dim includeValue As Integer

        'Continue reading from the datareader until
        'there is nothing left to read
        Do While dr.Read()
            'Assign database values to local variables
            paramName = dr("ParameterName").ToString
            paramValue = dr("ParameterValue").ToString
            includeValue = Convert.ToInt32(dr("IncludeValue"))
            'Put the values into the collection
            Me.Add(JobId, paramName, paramValue, includeValue)

        Loop

        dr.Close()

    End Sub

    ''' <summary>
    ''' Uses its own JobId argument, not the value stored by Add.
    ''' </summary>
    Public Sub DeleteFromDb(ByVal JobId As Integer)
        'Delete all parameters for the selected schedule
        Dim sb As New StringBuilder

        sb.Append("DELETE FROM ScheduleParameters WHERE JobID = ")
        sb.Append(JobId)

        SQLHelper.ExecuteSQLCommand(sb.ToString)

    End Sub

    Public Sub Clear()
        m_ParameterList.Clear()
    End Sub

End Class
