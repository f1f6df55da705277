' Represents one DynamicParameters row: a named report parameter whose values come from a
' LookupSQL query run against a stored connection. The constructors first reset every field, then
' look the row up either by ParameterID or by report and name. LoadFromDataReader copies the first
' row found and then calls GetConnectString. GetConnectString reads the matching Connections row
' and either takes its stored connect string or builds one from its fields, decrypting passwords
' when RSCommon.IsEncryptPasswordsOn is set. UpdateDB, InsertIntoDB and DeleteFromDB write the
' fields back as literal SQL.
Option Strict On
Option Explicit On

Imports System.Data.OleDb
Imports System.Text

Public Class DynamicParameter

  ''' <summary>
  ''' Tells the caller which kind of client to open with ConnectString. Only GetConnectString sets
  ''' it, and only when it builds a string from DatabaseType.
  ''' </summary>
  Public Enum RSProviderTypes
    OLEDB = 0
    ODBC = 1
  End Enum

  Private _ParameterID As Integer
  Private _ReportID As Integer
  Private _ConnectionID As Integer
  Private _ParameterName As String
  Private _LookupSQL As String
  ''' <summary>
  ''' Becomes True only after a DynamicParameters row has been loaded, so it also serves as a found
  ''' flag for the constructors that query the database.
  ''' </summary>
  Private _UseCustomLookup As Boolean
  Private _ConnectString As String
  ''' <summary>
  ''' None of the constructors reset this field. It stays at its default OLEDB value when the
  ''' connection supplies a ready-made connect string, or when its DatabaseType matches none of the
  ''' cases.
  ''' </summary>
  Private _ProviderType As RSProviderTypes

  Public Property ParameterId() As Integer
      Get
          Return _ParameterID
      End Get
      Set(ByVal Value As Integer)
          _ParameterID = Value
      End Set
  End Property

  Public Property ReportId() As Integer
      Get
          Return _ReportID
      End Get
      Set(ByVal Value As Integer)
          _ReportID = Value
      End Set
  End Property

  Public Property ConnectionId() As Integer
      Get
          Return _ConnectionID
      End Get
      Set(ByVal Value As Integer)
          _ConnectionID = Value
      End Set
  End Property

  Public Property ParameterName() As String
      Get
          Return _ParameterName
      End Get
      Set(ByVal Value As String)
          _ParameterName = Value
      End Set
  End Property

  Public Property LookupSQL() As String
      Get
          Return _LookupSQL
      End Get
      Set(ByVal Value As String)
          _LookupSQL = Value
      End Set
  End Property

  ''' <summary>
  ''' UseCustomLookup, ConnectString and ProviderType are read-only because the shown code only sets
  ''' them from database reads, never from callers.
  ''' </summary>
  Public ReadOnly Property UseCustomLookup() As Boolean
      Get
          Return _UseCustomLookup
      End Get
  End Property

  Public ReadOnly Property ConnectString() As String
      Get
          Return _ConnectString
      End Get
  End Property

  Public ReadOnly Property ProviderType() As RSProviderTypes
      Get
          Return _ProviderType
      End Get
  End Property

  Public ReadOnly Property EditHref() As String
      Get
          ' Builds a relative link to the edit page. For example, ParameterID 7 and ReportID 3
          ' give EditDynamicParameter.aspx?ParameterId=7&ReportId=3.
          Return "EditDynamicParameter.aspx?ParameterId=" & _ParameterID & "&ReportId=" & _ReportID
      End Get
  End Property

  Public ReadOnly Property DeleteHref() As String
      Get
          Return ""
      End Get
  End Property

  '---------------------------------------------------
    ' Name:         Constructor
    ' Inputs:       None.
    ' Returns:      Nothing.
    ' Assumptions:  None.
    '---------------------------------------------------
  Public Sub New()
    ' Sets defaults for a parameter that is not yet stored. The settable properties can then be
    ' filled in before calling InsertIntoDB.
    _ParameterID = 0
    _ReportID = 0
    _ConnectionID = 0
    _ParameterName = ""
    _LookupSQL = ""
    _UseCustomLookup = False
    _ConnectString = ""
  End Sub

  '---------------------------------------------------
    ' Name:         Constructor
    ' Inputs:       Integer - ReportID
    '               String - ParameterName
    ' Returns:      Nothing.
    ' Assumptions:  None.
    '---------------------------------------------------
  Public Sub New(ByVal ReportID As Integer, ByVal ParameterName As String)
    _ParameterID = 0
    _ReportID = 0
    _ConnectionID = 0
    _ParameterName = ""
    _LookupSQL = ""
    _UseCustomLookup = False
    _ConnectString = ""

    Dim rsData As OleDb.OleDbDataReader
    Dim strSQL As String = "SELECT * FROM DynamicParameters WHERE ReportID = " & ReportID & " AND ParameterName = " & DBColumnData.FormatStringForSQL(ParameterName)

    rsData = SQLHelper.GetDataReader(strSQL)
    ' If the plain name is not found, the lookup is tried again with the name wrapped as {?name}.
    ' For example, Region is tried first as Region and then as {?Region}. If neither matches, the
    ' fields keep their reset values and UseCustomLookup stays False.
    If rsData.HasRows = False Then
      ' This changes only the local ByVal argument, not the ParameterName property.
      ParameterName = "{?" & ParameterName & "}"
      Dim rsData2 As OleDb.OleDbDataReader
      Dim strSQL2 As String = "SELECT * FROM DynamicParameters WHERE ReportID = " & ReportID & " AND ParameterName = " & DBColumnData.FormatStringForSQL(ParameterName)

      rsData2 = SQLHelper.GetDataReader(strSQL2)
      LoadFromDataReader(rsData2)
      rsData2.Close()
      rsData.Close()
    Else
      LoadFromDataReader(rsData)
      rsData.Close()
    End If

  End Sub


  '---------------------------------------------------
    ' Name:         Constructor
    ' Inputs:       Integer - ParameterID
    ' Returns:      Nothing.
    ' Assumptions:  None.
    '---------------------------------------------------
  Public Sub New(ByVal ParameterId As Integer)
    ' Looks the parameter up by its ID alone. This is the constructor DynamicParameterCollection
    ' uses for each row it lists.
    _ParameterID = 0
    _ReportID = 0
    _ConnectionID = 0
    _ParameterName = ""
    _LookupSQL = ""
    _UseCustomLookup = False
    _ConnectString = ""

    Dim rsData As OleDb.OleDbDataReader
    Dim strSQL As String = "SELECT * FROM DynamicParameters WHERE DynamicParameters.ParameterID = " & ParameterId

    rsData = SQLHelper.GetDataReader(strSQL)
    LoadFromDataReader(rsData)
    rsData.Close()
  End Sub

  ''' <summary>
  ''' Reads at most one row. If the reader is empty nothing changes, which leaves a missing
  ''' parameter in its reset state.
  ''' </summary>
  Private Sub LoadFromDataReader(ByVal DataReader As Oledb.OleDbDataReader)

    If DataReader.Read() Then

      _UseCustomLookup = True
      _ParameterID = CType(DataReader("ParameterID"), Int32)
      _ReportID = CType(DataReader("ReportID"), Int32)
      _ConnectionID = CType(DataReader("ConnectionID"), Int32)
      ' TrimEnd removes any trailing padding so the stored name is kept without it.
      _ParameterName = DataReader("ParameterName").ToString().TrimEnd()
      _LookupSQL = DataReader("LookupSQL").ToString()

      ' Must come after the ConnectionID assignment, because GetConnectString reads _ConnectionID.
      GetConnectString()
    End If

  End Sub

  ''' <summary>
  ''' Public, so it can be called again after ConnectionId changes to refresh ConnectString and
  ''' ProviderType. If no Connections row matches, both keep their previous values.
  ''' </summary>
  Public Sub GetConnectString()
    Dim rsData As OleDb.OleDbDataReader
    Dim strSQL As String = "SELECT * FROM Connections WHERE ConnectionID = " & _ConnectionID
    Dim sbConnectString As StringBuilder

    rsData = SQLHelper.GetDataReader(strSQL)
    sbConnectString = New StringBuilder

    If rsData.Read Then
      ' A ConnectionType of ConnectString means the full string is stored as is. Any other value
      ' builds the string from DatabaseType, ServerName, DatabaseName, UserID and Password.
      If rsData("ConnectionType").ToString = "ConnectString" Then
        'Read the ConnectString from the database
        If RSCommon.IsEncryptPasswordsOn Then
          _ConnectString = Crypto.DecryptData(rsData("ConnectString").ToString)
        Else
          _ConnectString = rsData("ConnectString").ToString
        End If
      Else
        'Generate a ConnectString based on DB Fields
        Select Case rsData("DatabaseType").ToString
          Case "SQLServer"
            sbConnectString.Append("Provider=SQLOLEDB.1;Data Source=")
            sbConnectString.Append(rsData("ServerName").ToString)
            sbConnectString.Append(";initial catalog=")
            sbConnectString.Append(rsData("DatabaseName").ToString)
            sbConnectString.Append(";User ID=")
            sbConnectString.Append(rsData("UserID").ToString)
            sbConnectString.Append(";Password=")
            If RSCommon.IsEncryptPasswordsOn Then
              sbConnectString.Append(Crypto.DecryptData(rsData("Password").ToString))
            Else
              sbConnectString.Append(rsData("Password").ToString)
            End If
            sbConnectString.Append(";")
            _ProviderType = RSProviderTypes.OLEDB
          Case "Access"
            sbConnectString.Append("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=")
            sbConnectString.Append(rsData("DatabaseName").ToString)
            sbConnectString.Append(";")
            _ProviderType = RSProviderTypes.OLEDB
          Case "Oracle"
            sbConnectString.Append("Provider=MSDAORA;Driver=Microsoft ODBC for Oracle;Data Source=")
            sbConnectString.Append(rsData("ServerName").ToString)
            sbConnectString.Append(";User ID=")
            sbConnectString.Append(rsData("UserID").ToString)
            sbConnectString.Append(";Password=")
            If RSCommon.IsEncryptPasswordsOn Then
              sbConnectString.Append(Crypto.DecryptData(rsData("Password").ToString))
            Else
              sbConnectString.Append(rsData("Password").ToString)
            End If
            sbConnectString.Append(";")
            _ProviderType = RSProviderTypes.OLEDB
          Case "DSN"
            ' This branch is the only one that sets ODBC. It uses Uid and Pwd keys and adds no
            ' trailing semicolon.
            sbConnectString.Append("DSN=")
            sbConnectString.Append(rsData("ServerName").ToString)
            sbConnectString.Append(";Uid=")
            sbConnectString.Append(rsData("UserID").ToString)
            sbConnectString.Append(";Pwd=")
            If RSCommon.IsEncryptPasswordsOn Then
              sbConnectString.Append(Crypto.DecryptData(rsData("Password").ToString))
            Else
              sbConnectString.Append(rsData("Password").ToString)
            End If
            _ProviderType = RSProviderTypes.ODBC
        End Select

        _ConnectString = sbConnectString.ToString

      End If
    End If
    rsData.Close()
  End Sub

  '---------------------------------------------------
    ' Name:         UpdateDB
    ' Inputs:       None.
    ' Returns:      Nothing.
    ' Assumptions:  None.
    '---------------------------------------------------
  Public Sub UpdateDB()
    Dim strSQL As String = ""
    ' Finds the row by _ParameterID, so ParameterId must hold the stored ID. String fields go
    ' through FormatStringForSQL, while the IDs are written as plain numbers.
    strSQL = "UPDATE DynamicParameters SET "
    strSQL = strSQL & "ReportID = " & _ReportID.ToString & ", "
    strSQL = strSQL & "ConnectionID = " & _ConnectionID.ToString & ", "
    strSQL = strSQL & "ParameterName = " & DBColumnData.FormatStringForSQL(_ParameterName) & ", "
    strSQL = strSQL & "LookupSQL = " & DBColumnData.FormatStringForSQL(_LookupSQL) & " "
    strSQL = strSQL & "WHERE ParameterID = " & _ParameterID

    SQLHelper.ExecuteSQLCommand(strSQL)

  End Sub

  '---------------------------------------------------
    ' Name:         InsertintoDB
    ' Inputs:       None.
    ' Returns:      Nothing.
    ' Assumptions:  None.
    '---------------------------------------------------
  Public Sub InsertIntoDB()
    Dim sbSQL As StringBuilder

    sbSQL = New StringBuilder
    ' ParameterID is left out of the column list, and the insert does not change this object's
    ' ParameterId.
    sbSQL.Append("INSERT INTO DynamicParameters (ReportID, ConnectionID, ParameterName, LookupSQL) VALUES(")
    sbSQL.Append(_ReportID)
    sbSQL.Append(", ")
    sbSQL.Append(_ConnectionID)
    sbSQL.Append(", ")
    sbSQL.Append(DBColumnData.FormatStringForSQL(_ParameterName))
    sbSQL.Append(", ")
    sbSQL.Append(DBColumnData.FormatStringForSQL(_LookupSQL))
    sbSQL.Append(")")
    SQLHelper.ExecuteSQLCommand(sbSQL.ToString)
  End Sub

  '---------------------------------------------------
    ' Name:         DeleteFromDB
    ' Inputs:       Integer - ParameterId
    ' Returns:      Nothing.
    ' Assumptions:  None.
    '---------------------------------------------------
  Public Shared Sub DeleteFromDB(ByVal ParameterId As Integer)
    Dim strSQL As String

    ' Shared, so a row can be removed by its ID without loading the parameter first.
    strSQL = "DELETE FROM DynamicParameters WHERE ParameterID = " & ParameterId
    SQLHelper.ExecuteSQLCommand(strSQL)
  End Sub

End Class
