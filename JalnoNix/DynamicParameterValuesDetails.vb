''' <summary>
''' Holds two column names as plain strings, one for values and one for descriptions, and sets
''' nothing else of its own.
''' </summary>
Public Class DynamicParameterValuesDetails
    Inherits DetailsBase

    Private _ValueColumn As String
    Private _DescriptionColumn As String

    Public Property ValueColumn() As String
        Get
            Return _ValueColumn
        End Get
        Set(ByVal Value As String)
            _ValueColumn = Value
        End Set
    End Property

    Public Property DescriptionColumn() As String
        Get
            Return _DescriptionColumn
        End Get
        Set(ByVal Value As String)
            _DescriptionColumn = Value
        End Set
    End Property

    Sub New()

    End Sub

    ''' <summary>
    ''' VB names ignore case, so valueColumn alone would mean the parameter; the Me. prefix is what
    ''' sends each value to the property.
    ''' </summary>
    Sub New(ByVal valueColumn As String, ByVal descriptionColumn As String)

        Me.ValueColumn = valueColumn
        Me.DescriptionColumn = descriptionColumn

    End Sub

End Class
