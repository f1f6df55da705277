' Decides at construction time whether the product key from the report constants is a licensed
' key, a trial key or neither. It exposes the result through IsLicensed and TrialLicenseIsExpired.
' The constructor trims the key and matches it against fixed strings. The two trial keys also call
' TrialLicenseIsValid, which reads an install date from the registry and sets the expiry flag.
' Both flags are written only during New and only read afterward, so a changed key needs a new
' instance.
Imports Microsoft.Win32
Imports System.Resources
Public Class LicenseManager

    ''' <summary>
    ''' Starts True and is changed only by the constructor. The two trial keys never assign it, so a
    ''' trial instance still reports IsLicensed True and callers must check TrialLicenseIsExpired
    ''' separately.
    ''' </summary>
    Private _IsLicensed As Boolean = True
    Public ReadOnly Property IsLicensed As Boolean
        Get
            Return _IsLicensed
        End Get
    End Property

    Private m_AllowedUsers As Integer = 9999
    ''' <summary>
    ''' Stays False unless TrialLicenseIsValid sets it, so it reads False for every non-trial key.
    ''' </summary>
    Private m_TrialLicenseIsExpired As Boolean
    Private _IsTrial As Boolean
    Private _TrialLength As Integer
    Public ReadOnly Property TrialLicenseIsExpired As Boolean
        Get
            Return m_TrialLicenseIsExpired
        End Get
    End Property

    Public Sub New()
        Dim cons As Global.FenreNix.ReportConstant = Global.FenreNix.ReportConstant.GetReportConstant
        ' When trace logging is on, records the key and both culture names, which gives context
        ' for the culture-dependent date parse in TrialLicenseIsValid.
        If IsTraceLogOn() Then
            Dim log As New RSLog
            log.WriteEntry("LicenseManager.New()", "License Key", cons.ProductKey.Trim)
            log.WriteComment("Current Culture: " & System.Globalization.CultureInfo.CurrentCulture.ToString)
            log.WriteComment("System Culture: " & System.Globalization.CultureInfo.InstalledUICulture.ToString)
            log.Close()
        End If
        ' The key is compared after trimming; each listed non-trial key just sets _IsLicensed
        ' True.
        Select Case cons.ProductKey.Trim
            Case "6e4f3030-d817-4b93-808c-0fbdbe1d8c61"
                TrialLicenseIsValid(30)
                _IsTrial = True
                _TrialLength = 30
            Case "FE79E595-34AE-4f54-AE78-F68B2FABAE8C"
                TrialLicenseIsValid(60)
                _IsTrial = True
                _TrialLength = 60
            Case "50CDEC06-4259-451b-97C9-80CA7361EEE1"
                _IsLicensed = True
            Case "A4DF7AE9-3F5E-41a7-AC4D-B1871F0F5C6F"
                _IsLicensed = True
            Case "2D5F3610-18D6-46bb-83F9-7EEE1738DE7B"
                _IsLicensed = True
            Case "5B68A663-B08C-4366-B8B7-7A6213A1FBED"
                _IsLicensed = True
            Case "D0EF7D04-8C45-415c-B00E-B39801CC5DF1"
                _IsLicensed = True
            Case "6B53CE5C-FAC2-4895-8754-C9B90BD467F9"
                _IsLicensed = True
            Case "1BDF7790-C0F7-4ca1-B7AE-AD79401F4940"
                _IsLicensed = True
            Case "54E92E70-232F-4e69-BE95-2EAEA79E9C2C"
                _IsLicensed = True
            Case "023D552F-8539-47e3-832E-B3BE5B73923E"
                _IsLicensed = True
            Case "17998AAD-9F7F-4d53-9631-591D917A44B2"
                _IsLicensed = True
            Case "18FA78C4-5FA6-4778-BCAF-A00E03DD3038"
                _IsLicensed = True
            Case "DC15AB3A-3D7E-4ce7-B74A-E666248AC0D1"
                _IsLicensed = True
            Case "E48F6678-BEA8-4243-831A-BF85663496B9"
                _IsLicensed = True
            Case "CFCB61F5-7CEE-4728-9796-637BBCCF0C1F"
                _IsLicensed = True
            Case "9CE687EC-4B9A-4c27-9599-3AE816D85726"
                _IsLicensed = True
            Case "FFA53FAC-3B65-4313-BEB1-ED3C68B5CAF0"
                _IsLicensed = True
            Case "D0F28877-2485-495e-977E-10DADDDADC1A"
                _IsLicensed = True
            Case "58EB79A4-3D19-495e-8235-CFDCF602793A"
                _IsLicensed = True
            Case "7CDD1CC1-9ECE-4b99-902C-906B0679B481"
                _IsLicensed = True
            Case "D7A786A1-A6E0-4760-A80A-8DBD0B7E02E6"
                _IsLicensed = True
            Case "CB5859FA-E3BC-4722-BDCF-0C975F880D97"
                _IsLicensed = True
            Case "3CBA70BA-CBAE-4509-BACC-FD2D2109ACD0"
                _IsLicensed = True
            Case "ED13EC80-1DF2-4795-B979-EAC7F817A20F"
                _IsLicensed = True
            Case "664E2D16-399D-4ba3-A8B6-CBD3CFEB16F7"
                _IsLicensed = True
            Case "828F7C88-DF61-48dc-9531-EA395192A243"
                _IsLicensed = True
            Case "93014899-07B4-4a78-A9BF-CD54E3CB55B6"
                _IsLicensed = True
            Case "3C707947-2972-444a-954B-01444263AF06"
                _IsLicensed = True
            Case "A169688A-6738-4a64-991A-1E7D6CA84FEB"
                _IsLicensed = True
            Case "936154D9-86F3-4e28-AE1A-EE2B0814DFA7"
                _IsLicensed = True
            Case "E444816D-9DD9-44ae-8CCA-E8DC45C0187F"
                _IsLicensed = True

            Case "80E059F3-5C70-44ab-ADEE-74CD49006B18"
                _IsLicensed = True
            ' An empty or all-whitespace key trims to "" and ends here, with the same result as an
            ' unrecognised key in Case Else.
            Case ""
                _IsLicensed = False

            Case Else
                _IsLicensed = False

        End Select

    End Sub

    ''' <summary>
    ''' Marks the trial expired when more than NumberOfDays whole days have passed since the IDate
    ''' registry value. For 30, an install date exactly 30 days ago is still valid, and one 31 days
    ''' ago expires.
    ''' </summary>
    Private Sub TrialLicenseIsValid(ByVal NumberOfDays As Integer)
        Dim sDate As String = ""
        Try
            ' If the subkey is absent, OpenSubKey returns Nothing and the GetValue call throws; a
            ' missing IDate value throws at ToString. Both cases reach the Catch and count as
            ' expired.
            sDate = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Dorveno", False).GetValue("IDate").ToString
            If IsTraceLogOn() Then
                Dim log As New RSLog
                log.WriteEntry("LicenseManager:TrailLicenseIsValid(NumberOfDays)", "RegistryDate", sDate)
                log.Close()
            End If
            ' Date.Parse reads the string under the current culture, which is why the culture
            ' names are logged when it fails.
            Dim StartDate As Date = Date.Parse(sDate)
            ' TimeSpan.Days truncates to whole days, so an elapsed time of 30 days and 23 hours
            ' counts as 30.
            Dim CurrentDate As TimeSpan = Date.Now.Subtract(StartDate)
            If CurrentDate.Days > NumberOfDays Then
                m_TrialLicenseIsExpired = True
            End If
        Catch ex As Exception
            Dim log As New RSLog
            log.WriteComment("Value of IDate: " & sDate)
            log.WriteComment("Current Culture: " & System.Globalization.CultureInfo.CurrentCulture.ToString)
            log.WriteComment("System Culture: " & System.Globalization.CultureInfo.InstalledUICulture.ToString)
            log.WriteEntry("Error with in LicenseManager:TrailLicenseIsValid", "LicenseManager", ex.Message)
            log.Close()
            m_TrialLicenseIsExpired = True
        End Try
    End Sub


End Class
