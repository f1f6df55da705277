' Logs a user into the web application and reports the outcome through LoginResult. Each
' constructor looks up a user by ID, by login name, or by login name and password. A user who is
' not active gets NotActive; any other found user goes through AttemptLogin, which checks
' authentication and the license. Whenever a user is found, it and its ID go into the current
' session, whatever the outcome. DoLogOut removes the session's logged-in record.
Imports System.Web
Imports FenreNix

Public Class EVSATOWebLogin
    Inherits RSComponentBase

    Private _UserID As Integer
    Private _UserLogin As String
    Private _Password As String
    ''' <summary>
    ''' Captured from HttpContext.Current when the object is created, so it must be built during a
    ''' request with session state, because every Session call below dereferences it.
    ''' </summary>
    Private _HttpContext As HttpContext = HttpContext.Current
    ''' <summary>
    ''' The constructors leave this untouched when no user is found, so a missing user reads as
    ''' AuthenticationFailed.
    ''' </summary>
    Private _LoginStatus As LoginStatus = LoginStatus.AuthenticationFailed

    Public Enum LoginStatus
        LoginSucceeded
        AuthenticationFailed
        AllLicensesInUse
        InvalidProductKey
        TrialLicenseExpired
        NotActive
        SessionExpired
    End Enum

    Public ReadOnly Property LoginResult() As LoginStatus
        Get
            Return _LoginStatus
        End Get
    End Property

    Public Sub New(ByVal UserID As Integer)
        _UserID = UserID

        Dim rsUser As User = BLL.User.GetUserByID(UserID)

        If Not rsUser Is Nothing Then
            _UserLogin = rsUser.UserLogin
            If rsUser.Active = False Then
                _LoginStatus = LoginStatus.NotActive
            Else
                'Attempt a login
                AttemptLogin(rsUser)
            End If
            ' The user is stored even when the status is NotActive or a license failure, so
            ' callers must check LoginResult rather than the presence of "RSUser".
            _HttpContext.Session.Add("RSUser", rsUser)
            _HttpContext.Session.Add("UserID", rsUser.ID)
        End If
    End Sub

    Public Sub New(ByVal UserLogin As String)
        _UserLogin = UserLogin

        ' Looks the user up by name only, so no password is checked on this path.
        Dim rsUser As User = FenreNix.User.GetUserByUserName(UserLogin)
        If Not rsUser Is Nothing Then
            If TraceLog Then
                Dim log As New EVSATOLog
                log.WriteComment("Active field: " & rsUser.Active.ToString())
                log.Close()
            End If

            If rsUser.Active = False Then
                _LoginStatus = LoginStatus.NotActive
            Else
                'Attempt a login
                AttemptLogin(rsUser)
            End If
            _HttpContext.Session.Add("RSUser", rsUser)
            _HttpContext.Session.Add("UserID", rsUser.ID)
        End If
    End Sub

    Public Sub New(ByVal UserLogin As String, ByVal Password As String)
        _UserLogin = UserLogin
        _Password = Password

        If Common.Utilities.IsTraceLogOn Then
            Dim oLog As New EVSATOLog
            oLog.WriteComment("UserID: " & UserLogin)
            oLog.Close()
        End If

        ' Nothing here means no user matched both the name and the password, and the status stays
        ' AuthenticationFailed.
        Dim rsUser As User = FenreNix.User.GetUserByUserNameAndPassword(UserLogin, Password)
        If Not rsUser Is Nothing Then
            If Common.Utilities.IsTraceLogOn Then
                Dim log As New EVSATOLog
                log.WriteComment("Get User: " & rsUser.FullName)
                log.Close()
            End If

            If rsUser.Active = False Then
                _LoginStatus = LoginStatus.NotActive
            Else
                'Attempt a login
                AttemptLogin(rsUser)
            End If
            _HttpContext.Session.Add("RSUser", rsUser)
            _HttpContext.Session.Add("UserID", rsUser.ID)
        End If
    End Sub

    Private Sub AttemptLogin(ByVal rsUser As User)
        'Get licensing information
        Dim oLicenseManager As New LicenseManager
        If rsUser.HasBeenAuthenticated Then
            If Not oLicenseManager.IsLicensed Then
                _LoginStatus = LoginStatus.InvalidProductKey
            End If
            ' This check runs after the license check, so TrialLicenseExpired wins if both
            ' conditions hold.
            If oLicenseManager.TrialLicenseIsExpired Then
                _LoginStatus = LoginStatus.TrialLicenseExpired
            End If
            If oLicenseManager.IsLicensed AndAlso Not oLicenseManager.TrialLicenseIsExpired Then
                If TraceLog Then
                    Dim log As New EVSATOLog
                    log.WriteEntry("EVSATOWebLogin.AttemptLogin(EVSATOUser)", "Licensed", "True")
                    log.Close()
                End If

                ' A session that is already recorded is not inserted again, and its last logon and
                ' logon count are not updated, but the status is still set to LoginSucceeded.
                If (Not BLL.LoggedInUsers.IsLoggedIn(_HttpContext.Session.SessionID)) Then
                    FenreNix.LoggedInUsers.InsertLoggedInUser(_HttpContext.Session.SessionID, _UserLogin)
                    'Update matching user record with the new login attempt
                    User.UpdateUserLastLogon(rsUser.ID)
                    User.UpdateUserLogonCount(rsUser.ID, rsUser.LogonCount)
                End If

                _LoginStatus = LoginStatus.LoginSucceeded
            End If
        Else
            _LoginStatus = LoginStatus.AuthenticationFailed
        End If

        ' This runs outside the authentication test, so "TrialMessage" is set after every attempt,
        ' including failed ones, and is an empty string when there is no trial text.
        If oLicenseManager.TrialMessage.Trim.Length > 0 Then
            _HttpContext.Session.Add("TrialMessage", oLicenseManager.TrialMessage.Trim)
        Else
            _HttpContext.Session.Add("TrialMessage", "")
        End If
    End Sub

    ''' <summary>
    ''' Only the logged-in record for the session is deleted; the values stored in the session are
    ''' left as they are.
    ''' </summary>
    Public Shared Sub DoLogOut(ByVal strSessionID As String)
        BLL.LoggedInUsers.DeleteLoggedInUserBySessionID(strSessionID)
    End Sub

End Class
