''' <summary>
''' Holds a set of report-wide settings as plain get/set properties on top of DetailsBase, with no
''' validation or other logic in any accessor. The parameterless constructor keeps the field
''' defaults, while the nine-argument constructor sets the inherited ID to 0 and then copies each
''' argument through its property. Instances share no state.
''' </summary>
Public Class ReportConstantDetails
    Inherits DetailsBase
    ''' <summary>
    ''' Both security flags start as True, so an object built with the parameterless constructor has
    ''' row and report security switched on until a caller clears them.
    ''' </summary>
    Private _UseRowSecurity As Boolean = True
	Public Property UseRowSecurity() As Boolean
		Get
			Return _UseRowSecurity
		End Get
		Set(ByVal value As Boolean)
			_UseRowSecurity = value
		End Set
	End Property
	''' <summary>
	''' The string fields start as empty strings rather than Nothing, so reading any of them on a
	''' fresh object gives an empty string.
	''' </summary>
	Private _CompanyName As String = ""
	Public Property CompanyName() As String
		Get
			Return _CompanyName
		End Get
		Set(ByVal value As String)
			_CompanyName = value
		End Set
	End Property
	Private _HelpLine As String = ""
	Public Property HelpLine() As String
		Get
			Return _HelpLine
		End Get
		Set(ByVal value As String)
			_HelpLine = value
		End Set
	End Property
	Private _ProductKey As String = ""
	Public Property ProductKey() As String
		Get
			Return _ProductKey
		End Get
		Set(ByVal value As String)
			_ProductKey = value
		End Set
	End Property
	Private _UseReportSecurity As Boolean = True
	Public Property UseReportSecurity() As Boolean
		Get
			Return _UseReportSecurity
		End Get
		Set(ByVal value As Boolean)
			_UseReportSecurity = value
		End Set
	End Property
	Private _ProductName As String = ""
	Public Property ProductName() As String
		Get
			Return _ProductName
		End Get
		Set(ByVal value As String)
			_ProductName = value
		End Set
	End Property
	Private _FooterText As String = ""
	Public Property FooterText() As String
		Get
			Return _FooterText
		End Get
		Set(ByVal value As String)
			_FooterText = value
		End Set
	End Property
	Private _DefaultStyleSheet As String = ""
	Public Property DefaultStyleSheet() As String
		Get
			Return _DefaultStyleSheet
		End Get
		Set(ByVal value As String)
			_DefaultStyleSheet = value
		End Set
	End Property
	Private _ProductVersion As String = ""
	Public Property ProductVersion() As String
		Get
			Return _ProductVersion
		End Get
		Set(ByVal value As String)
			_ProductVersion = value
		End Set
	End Property
	Public Sub New()
		
	End Sub
	
    Public Sub New(ByVal useRowSecurity As Boolean, _
				   ByVal companyName As String, _
				   ByVal helpLine As String, _
				   ByVal productKey As String, _
				   ByVal useReportSecurity As Boolean, _
				   ByVal productName As String, _
				   ByVal footerText As String, _
				   ByVal defaultStyleSheet As String, _
				   ByVal productVersion As String)
        ' ID is reset to 0 before the values are copied, whereas the parameterless constructor
        ' does not set ID at all.
        ID = 0
		
        ' The Me. prefix matters because Visual Basic ignores case, so each parameter name hides
        ' the property of the same name; without the prefix, each line would assign the parameter
        ' to itself and leave the property unchanged.
        Me.UseRowSecurity = useRowSecurity
		Me.CompanyName = companyName
		Me.HelpLine = helpLine
		Me.ProductKey = productKey
		Me.UseReportSecurity = useReportSecurity
		Me.ProductName = productName
		Me.FooterText = footerText
		Me.DefaultStyleSheet = defaultStyleSheet
		Me.ProductVersion = productVersion
    End Sub
End Class
