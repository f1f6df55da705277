' Holds the application-wide report settings (two security switches, company and product text,
' help line, footer, style sheet, product key and version) and moves them between callers and
' SiteProvider.GeneralData through ReportConstantDetails. GetReportConstant reads the full set,
' and GetReportConstantProductName reads only the product name. Each read uses its own cache key
' when Settings.Report.EnableCaching is on. UpdateReportConstant writes every field back through
' the provider and then purges the "reportConstant" key.
Imports System.ComponentModel

Imports JalnoNix

#Region "ReportConstant"

''' <summary>
''' Represents a ReportConstant
''' </summary>
<DataObject()>
Public Class ReportConstant
    Inherits RSBase
    '
#Region "Variables and Properties"

    ''' <summary>
    ''' This switch and UseReportSecurity both default to True, so an instance made with the
    ''' parameterless constructor has row and report security on until they are set otherwise.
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

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(
        ByVal useRowSecurity As Boolean,
        ByVal companyName As String,
        ByVal helpLine As String,
        ByVal productKey As String,
        ByVal useReportSecurity As Boolean,
        ByVal productName As String,
        ByVal footerText As String,
        ByVal defaultStyleSheet As String,
        ByVal productVersion As String)
        ' No ID is read from or written to ReportConstantDetails, so every instance built here
        ' carries 0 whatever is stored.
        Me.ID = 0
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

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Returns a ReportConstant object filled with the data taken from the ReportConstant
    ''' </summary>
    Private Shared Function _
        GetReportConstantFromReportConstantDetails(
            ByVal record As ReportConstantDetails) As ReportConstant
        ' A missing record maps to Nothing, so GetReportConstant can return Nothing when the
        ' provider has no settings row.
        If IsNothing(record) Then
            Return Nothing
        Else
            Return New ReportConstant(
                record.UseRowSecurity,
                record.CompanyName,
                record.HelpLine,
                record.ProductKey,
                record.UseReportSecurity,
                record.ProductName,
                record.FooterText,
                record.DefaultStyleSheet,
                record.ProductVersion)
        End If
    End Function

    ''' <summary>
    ''' Returns a ReportConstant object.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)>
    Public Shared Function GetReportConstant() As ReportConstant
        Dim cacheKey As String = "reportConstant"

        If Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            ' Reached only when caching is on and the entry is present. A cached Nothing counts as
            ' a miss and is fetched again.
            Return DirectCast(Cache(cacheKey), ReportConstant)
        Else
            Dim result As ReportConstant =
                    GetReportConstantFromReportConstantDetails(SiteProvider.GeneralData.GetReportConstant())

            ' The result goes to CacheData even when it is Nothing or caching is off. RSBase
            ' decides what is kept.
            CacheData(cacheKey, result)

            Return result
        End If
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)>
    Public Shared Function GetReportConstantProductName() As String
        ' This key is separate from the full record's key, so the product name is cached and read
        ' without loading the whole ReportConstant.
        Dim cacheKey As String = "reportConstant_ProductName"
        Dim result As String = ""

        If Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            ' CStr turns the cached Object back into a String. The branch below is what stores it.
            result = CStr(Cache(cacheKey))
        Else
            ' Read directly from the provider rather than taken from GetReportConstant, so this
            ' value does not depend on the full record's cache entry.
            result = SiteProvider.GeneralData.GetReportConstantProductName()

            CacheData(cacheKey, result)
        End If

        Return result
    End Function


    ''' <summary>
    ''' Updates a ReportConstant.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Update, True)>
    Public Shared Function UpdateReportConstant(ByVal record As ReportConstant) As Boolean
        ' Every field is copied into the details. Changing one setting therefore needs the caller
        ' to start from the current values, for example those returned by GetReportConstant, or
        ' the other fields are overwritten.
        Dim details As New ReportConstantDetails(
                record.UseRowSecurity,
                record.CompanyName,
                record.HelpLine,
                record.ProductKey,
                record.UseReportSecurity,
                record.ProductName,
                record.FooterText,
                record.DefaultStyleSheet,
                record.ProductVersion)
        '
        Dim result As Boolean = SiteProvider.GeneralData.UpdateReportConstant(details)

        ' The purge runs whatever the provider returned.
        PurgeCacheItems("reportConstant")

        Return result
    End Function


#End Region

End Class

#End Region
