''' <summary>
''' Holds five independent strings, set through the properties or the five-argument constructor,
''' with no validation of any value.
''' </summary>
Public Class RowSecurity
  Private m_Folder As String
  Private m_Table As String
  Private m_Column As String
  Private m_Operator As String
  Private m_Value As String

  Public Property Folder() As String
    Get
      Return m_Folder
    End Get
    Set(ByVal Value As String)
      m_Folder = Value
    End Set
  End Property
  Public Property Table() As String
    Get
      Return m_Table
    End Get
    Set(ByVal Value As String)
      m_Table = Value
    End Set
  End Property
  Public Property Column() As String
    Get
      Return m_Column
    End Get
    Set(ByVal Value As String)
      m_Column = Value
    End Set
  End Property
  Public Property RowOperator() As String
    Get
      Return m_Operator
    End Get
    Set(ByVal Value As String)
      m_Operator = Value
    End Set
  End Property
  Public Property Value() As String
    Get
      Return m_Value
    End Get
    Set(ByVal Value As String)
      ' The setter's parameter named Value shadows the property, so this stores the incoming
      ' string.
      m_Value = Value
    End Set
  End Property

  ''' <summary>
  ''' Leaves every field Nothing until its property is set.
  ''' </summary>
  Public Sub New()
  End Sub
  ''' <summary>
  ''' Arguments are positional, so callers must pass them in the order Folder, Table, Column,
  ''' RowOperator, Value.
  ''' </summary>
  Public Sub New(ByVal Folder As String, _
                 ByVal Table As String, _
                 ByVal Column As String, _
                 ByVal RowOperator As String, _
                 ByVal Value As String)
    m_Folder = Folder
    m_Table = Table
    m_Column = Column
    m_Operator = RowOperator
    m_Value = Value
  End Sub
End Class
