' Collects the dynamic parameters defined for one report. GetFromDB reads the matching
' ParameterIDs and builds each DynamicParameter through its ID constructor, which runs its own
' queries. A report with three parameters therefore costs the listing query plus, for each
' parameter, one parameter query and one connection query.
Option Strict On
Option Explicit On

Imports System.Data.OleDb


Public Class DynamicParameterCollection : Implements Collections.ICollection

  ''' <summary>
  ''' Created in the constructor. Count, SyncRoot, IsSynchronized and enumeration all delegate to
  ''' it.
  ''' </summary>
  Private m_ParameterList As ArrayList

  '-----------------------------------------------
  '       Interface Implementations of ICollection
  '-----------------------------------------------
  Public ReadOnly Property Count() As Integer Implements Collections.ICollection.Count
      Get
          Return m_ParameterList.Count
      End Get
  End Property

  Public ReadOnly Property IsSynchronized() As Boolean Implements Collections.ICollection.IsSynchronized
      Get
          Return m_ParameterList.IsSynchronized
      End Get
  End Property

  Public ReadOnly Property SyncRoot() As Object Implements Collections.ICollection.SyncRoot
      Get
          Return m_ParameterList.SyncRoot
      End Get
  End Property

  '-----------------------------------------------
  '       Implementations of original class
  '-----------------------------------------------
    '---------------------------------------------------
 ' Name:         Constructor
 ' Inputs:       None.
 ' Returns:      Nothing.
 ' Assumptions:  None.
 '---------------------------------------------------
  Public Sub New()
    m_ParameterList = New ArrayList
  End Sub

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements Collections.ICollection.CopyTo
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
        Return m_ParameterList.GetEnumerator()
    End Function

    '---------------------------------------------------
 ' Name:         Add
 ' Inputs:       Parameter - ParameterToAdd.
 ' Returns:      Nothing.
 ' Assumptions:  None.
 '---------------------------------------------------
    Public Sub Add(ByVal MyDynamicParameter As DynamicParameter)
        ' Appends without checking for duplicates or Nothing.
        m_ParameterList.Add(MyDynamicParameter)
    End Sub

    '---------------------------------------------------
  ' Name:         GetFromDB
  ' Inputs:       Integer - ReportID.
  ' Returns:      Nothing.
  ' Assumptions:  None.
  '---------------------------------------------------
  Public Sub GetFromDB(ByVal ReportID As Integer)
    ' Adds to any parameters already held, so calling it twice for the same report doubles the
    ' entries.
    Dim rsData As OleDb.OleDbDataReader
    Dim strSQL As String = "SELECT ParameterID, ReportID, ConnectionID, ParameterName, LookupSQL FROM DynamicParameters WHERE ReportID = " & ReportID

    rsData = SQLHelper.GetDataReader(strSQL)
    ' The Try/Finally closes the listing reader even if a parameter constructor throws partway
    ' through. Parameters added before the failure stay in the list.
    Try
      While rsData.Read
        Dim rDynamicParameter As DynamicParameter
        ' Only ParameterID is used from this row; the constructor reads the other selected columns
        ' again itself.
        rDynamicParameter = New DynamicParameter(CType(rsData("ParameterID"), Int32))

        Add(rDynamicParameter)
      End While
    Finally
      rsData.Close()
    End Try
  End Sub

End Class
