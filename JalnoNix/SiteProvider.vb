''' <summary>
''' Static access point for data: GeneralData returns RSProvider.Instance(), and ProviderType reads
''' the configured provider type from global settings.
''' </summary>
Public NotInheritable Class SiteProvider

    Public Shared ReadOnly Property GeneralData() As RSProvider
        Get
            ' Return Data Provider
            Return RSProvider.Instance()

        End Get
    End Property

    Public Shared ReadOnly Property ProviderType() As String
        Get
            ' Return Provider Type
            Return Globals.Settings.rsWeb.ProviderType
        End Get
    End Property
End Class
