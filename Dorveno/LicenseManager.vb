' Works out the license state from the product key stored in the report constants. The constructor
' compares the trimmed key with a fixed set. Two keys are 30-day and 60-day trials, whose days
' left come from an install date read from the registry. The others are full licenses, and any
' unmatched key makes IsLicensed false. All state is set once in the constructor, so a new
' instance is needed to see a changed key or date. TrialMessage builds user-facing text from the
' resulting properties.
Imports FenreNix

Public Class LicenseManager
    Inherits RSComponentBase

    ''' <summary>
    ''' Starts as True, so the trial keys count as licensed; only the Case Else branch sets it to
    ''' False.
    ''' </summary>
    Private _IsLicensed As Boolean = True
    Private _TrialLicenseIsExpired As Boolean
    Private _TrialDaysLeft As Integer
    Private _IsTrial As Boolean
    Private _TrialLength As Integer

    Public ReadOnly Property IsLicensed() As Boolean
        Get
            Return _IsLicensed
        End Get
    End Property

    Public ReadOnly Property TrialLicenseIsExpired() As Boolean
        Get
            Return _TrialLicenseIsExpired
        End Get
    End Property

    Public ReadOnly Property TrialDaysLeft() As Integer
        Get
            Return _TrialDaysLeft
        End Get
    End Property

    Public ReadOnly Property IsTrial() As Boolean
        Get
            Return _IsTrial
        End Get
    End Property

    Public ReadOnly Property TrialLength() As Integer
        Get
            Return _TrialLength
        End Get
    End Property

    ''' <summary>
    ''' Example: on a 30-day trial installed 28 days ago, TrialDaysLeft is 2, giving "2 days left in
    ''' trial". A non-trial license returns an empty string.
    ''' </summary>
    Public ReadOnly Property TrialMessage() As String
        Get
            Dim strMessage As String = ""
            If Me.TrialLicenseIsExpired Then
                strMessage = "Your " & Me.TrialLength & " day trial license has expired."
            Else
                If Me.IsTrial Then
                    ' Zero means the elapsed whole days equal the trial length exactly; the trial
                    ' is not yet expired, because expiry needs strictly more days.
                    If Me.TrialDaysLeft = 0 Then
                        strMessage = "This is the last day of the trial"
                    ElseIf Me.TrialDaysLeft = 1 Then
                        strMessage = TrialDaysLeft.ToString & " day left in trial"
                    ElseIf Me.TrialDaysLeft > 0 Then
                        strMessage = TrialDaysLeft.ToString & " days left in trial"
                    Else
                        strMessage = "Your " & Me.TrialLength & " day trial license has expired."
                    End If
                End If
            End If
            Return strMessage
        End Get
    End Property

    Public Sub New()

        Dim rsReportConstant As BLL.ReportConstant = BLL.ReportConstant.GetReportConstant()
        If TraceLog Then
            Dim log As New EVSATOLog
            log.WriteComment("Current Culture: " & System.Globalization.CultureInfo.CurrentCulture.ToString())
            log.WriteComment("System Culture: " & System.Globalization.CultureInfo.InstalledUICulture.ToString())
            log.Close()
        End If

        ' Trimming lets surrounding whitespace in the stored key still match a case.
        Dim strCheck As String = rsReportConstant.ProductKey.Trim()
        Select Case strCheck
            Case "<TRIAL_30_PRODUCT_KEY>"
                ' The trial length is passed in directly because _TrialLength is only assigned
                ' after this call returns.
                TrialLicenseIsValid(30)
                _IsTrial = True
                _TrialLength = 30
            Case "<TRIAL_60_PRODUCT_KEY>"
                TrialLicenseIsValid(60)
                _IsTrial = True
                _TrialLength = 60
            Case "<PRODUCT_KEY_01>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_02>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_03>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_04>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_05>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_06>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_07>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_08>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_09>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_10>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_11>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_12>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_13>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_14>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_15>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_16>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_17>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_18>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_19>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_20>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_21>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_22>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_23>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_24>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_25>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_26>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_27>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_28>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_29>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_30>"
                _IsLicensed = True
            Case "<PRODUCT_KEY_31>"
                _IsLicensed = True
            Case Else
                _IsLicensed = False
        End Select
    End Sub

    ''' <summary>
    ''' Sets _TrialDaysLeft and _TrialLicenseIsExpired from the install date stored under
    ''' HKLM\SOFTWARE\Dorveno, value IDate.
    ''' </summary>
    Private Sub TrialLicenseIsValid(ByVal NumberOfDays As Integer)
        Dim strDate As String = ""
        Try
            'Get the install date
            strDate = _
                Microsoft.Win32.Registry.LocalMachine.OpenSubKey( _
                "SOFTWARE\Dorveno", False) _
                .GetValue("IDate").ToString
            If TraceLog Then
                Dim log As New EVSATOLog
                log.WriteEntry("LicenseManager:TrailLicenseIsValid(NumberOfDays)", "RegistryDate", strDate)
                log.Close()
            End If

            ' Date.Parse uses the current culture, which is why the cultures are logged when
            ' parsing fails.
            Dim dteInstallDate As Date = Date.Parse(strDate)
            Dim ts As TimeSpan = DateTime.Now.Subtract(dteInstallDate)
            ' Example: a 30-day trial installed 31.5 days ago gives ts.Days 31, so 1 is subtracted
            ' to leave -1 days and the trial is marked expired. At exactly 30 days, 0 days are
            ' left and the trial is not expired.
            _TrialDaysLeft = NumberOfDays - ts.Days
            If ts.Days > NumberOfDays Then
                _TrialLicenseIsExpired = True
            End If
        Catch ex As Exception
            Dim log As New EVSATOLog
            log.WriteComment("Value of IDate: " & strDate)
            log.WriteComment("Current Culture: " & System.Globalization.CultureInfo.CurrentCulture.ToString())
            log.WriteComment("System Culture: " & System.Globalization.CultureInfo.InstalledUICulture.ToString())
            log.WriteEntry("Error with in LicenseManager:TrailLicenseIsValid", "LicenseManager", ex.Message)
            log.Close()

            ' Any failure, such as a missing registry entry or an unparsable date, is treated as
            ' an expired trial, and _TrialDaysLeft stays 0.
            _TrialLicenseIsExpired = True
        End Try
    End Sub

End Class
