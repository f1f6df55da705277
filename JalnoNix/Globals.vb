Imports System.Configuration

Public NotInheritable Class Globals

    ''' <summary>
    ''' Read once, when the class is first used. GetSection returns Nothing when no "JalnoNix"
    ''' section exists, so Settings can be Nothing. A section of another type makes the cast throw,
    ''' and that surfaces as a TypeInitializationException on first access.
    ''' </summary>
    Public Shared ReadOnly Settings As JalnoNix = CType(ConfigurationManager.GetSection("JalnoNix"), JalnoNix)

    Public Shared Function GetConnectionStrings() As ConnectionStringSettingsCollection
        Return ConfigurationManager.ConnectionStrings
    End Function

    ''' <summary>
    ''' Returns Nothing, not an exception, when the name is not configured.
    ''' </summary>
    Public Shared Function GetConnectionStringByName(ByVal name As String) As String
        ' Assume failure.
        Dim returnValue As String = Nothing

        ' Look for the name in the connectionStrings section.
        Dim connSettings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(name)

        ' If found, return the connection string.
        If Not connSettings Is Nothing Then
            returnValue = connSettings.ConnectionString
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' The first entry in collection order wins, and later entries with the same provider are
    ''' ignored. Returns Nothing if none match.
    ''' </summary>
    Public Shared Function GetConnectionStringByProvider(ByVal providerName As String) As String
        ' Assume failure.
        Dim returnValue As String = Nothing

        ' Get the connectionStrings section.
        Dim connSettings As ConnectionStringSettingsCollection = ConfigurationManager.ConnectionStrings

        ' Return the first connection string of the provider.
        If Not connSettings Is Nothing Then
            For Each cs As ConnectionStringSettings In connSettings
                If cs.ProviderName = providerName Then
                    returnValue = cs.ConnectionString
                    Exit For
                End If
            Next
        End If

        Return returnValue
    End Function

End Class
