' Binds the "FenreNix" section of the application configuration file to typed properties that
' drive caching in the business objects. Globals loads the section once into a shared field.
' RSBase.CacheData and every Get method in the record classes then read Settings.Report to decide
' whether to use the cache and how long entries live.
Imports System.Configuration

Public Class ConfigSection

    Public Sub New()

    End Sub

End Class

Public Class FenreNix
    Inherits ConfigurationSection

#Region "Constructor"
    Public Sub New()

    End Sub
#End Region

#Region "Config File Properties"

    <ConfigurationProperty("defaultCacheDuration", DefaultValue:="600")>
    Public Property DefaultCacheDuration() As Integer
        Get
            Return CType(Me("defaultCacheDuration"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("defaultCacheDuration") = value
        End Set
    End Property

    ''' <summary>
    ''' IsRequired makes the configuration system reject a FenreNix section that lacks a reportBLL
    ''' child element.
    ''' </summary>
    <ConfigurationProperty("reportBLL", IsRequired:=True)>
    Public ReadOnly Property Report() As ReportBLLElement
        Get
            Return CType(Me("reportBLL"), ReportBLLElement)
        End Get

    End Property

#End Region

End Class

Public Class ReportBLLElement
    Inherits ConfigurationElement

#Region "Config File Properties"

    ''' <summary>
    ''' The value is in seconds. CacheData adds it to the current UTC time to get an absolute
    ''' expiry, so the default 600 drops an entry ten minutes after it was stored.
    ''' </summary>
    <ConfigurationProperty("cacheDuration", DefaultValue:="600")>
    Public Property CacheDuration() As Integer
        Get
            Return CType(Me("cacheDuration"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("cacheDuration") = value
        End Set
    End Property

    ''' <summary>
    ''' When this is false, each Get method skips the cache lookup and CacheData stores nothing, so
    ''' every call goes to the data layer.
    ''' </summary>
    <ConfigurationProperty("enableCaching", DefaultValue:="true")>
    Public Property EnableCaching() As Boolean
        Get
            Return CType(Me("enableCaching"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("enableCaching") = value
        End Set
    End Property

#End Region

End Class

Public NotInheritable Class Globals

#Region "Config File Properties"
    ''' <summary>
    ''' Read once, when Globals is first used. GetSection returns Nothing if no "FenreNix"
    ''' section is declared, and every Settings.Report access then throws a
    ''' NullReferenceException.
    ''' </summary>
    Public Shared ReadOnly Settings As FenreNix = CType(System.Configuration.ConfigurationManager.GetSection("FenreNix"), FenreNix)

#End Region

    Public Sub New()
    End Sub

End Class
