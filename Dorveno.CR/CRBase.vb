''' <summary>
''' Base class of the Crystal helpers.
''' </summary>
Public MustInherit Class CRBase
End Class
