Imports System.Configuration

''' <summary>
''' The "JalnoNix" configuration section. Its rsWeb element names the data provider and the
''' portal connection string.
''' </summary>
Public Class JalnoNix
    Inherits ConfigurationSection

#Region "Config File Properties"

    <ConfigurationProperty("rsWeb", IsRequired:=True)>
    Public ReadOnly Property rsWeb() As RSWebElement
        Get
            Return CType(Me("rsWeb"), RSWebElement)
        End Get
    End Property

#End Region

End Class

Public Class RSWebElement
    Inherits ConfigurationElement

#Region "Config File Properties"

    ''' <summary>
    ''' Full name of the RSProvider subclass, e.g. "JalnoNix.SqlClient.SQLProvider".
    ''' </summary>
    <ConfigurationProperty("providerType", IsRequired:=True)>
    Public Property ProviderType() As String
        Get
            Return CStr(Me("providerType"))
        End Get
        Set(ByVal value As String)
            Me("providerType") = value
        End Set
    End Property

    <ConfigurationProperty("connectionString", IsRequired:=True)>
    Public Property ConnectionString() As String
        Get
            Return CStr(Me("connectionString"))
        End Get
        Set(ByVal value As String)
            Me("connectionString") = value
        End Set
    End Property

#End Region

End Class
