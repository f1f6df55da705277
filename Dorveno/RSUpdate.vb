' Compares a database version string with the version held in this component and, when they
' differ, calls UpdateRS once for each intermediate version string, in ascending order. Callers
' must set the three Version properties before calling CheckForUpdate. The parsed database version
' is stored in the _intDBVersion fields. Candidate versions are listed within fixed loop limits:
' majors up to 10, minors up to 30, and builds up to 20, or up to 30 when only the build differs.
Option Strict Off
Imports FenreNix
Imports RSCommon

Partial Public Class RSUpdate
    Inherits RSComponentBase
    ''' <summary>
    ''' Holds the last database version parsed by CheckForUpdate. Each call overwrites it, and only
    ''' that method reads it.
    ''' </summary>
    Dim _intDBVersionMajor As Integer
    Dim _intDBVersionMinor As Integer
    Dim _intDBVersionBuild As Integer
    Private _VersionMajor As Integer
    Private _VersionMinor As Integer
    Private _VersionBuild As Integer

    Public Property VersionMajor() As Integer
        Get
            Return (_VersionMajor)
        End Get
        Set(ByVal Value As Integer)
            _VersionMajor = Value
        End Set
    End Property

    Public Property VersionMinor() As Integer
        Get
            Return (_VersionMinor)
        End Get
        Set(ByVal Value As Integer)
            _VersionMinor = Value
        End Set
    End Property

    Public Property VersionBuild() As Integer
        Get
            Return (_VersionBuild)
        End Get
        Set(ByVal Value As Integer)
            _VersionBuild = Value
        End Set
    End Property

    Public Function CheckForUpdate(ByVal DBVersion As String) As Boolean

        Dim SplitString() As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ' Expects at least three dot-separated integer parts. Fewer parts throw
        ' IndexOutOfRangeException, non-numeric parts make Convert.ToInt32 throw FormatException,
        ' and parts after the third are ignored.
        SplitString = DBVersion.Split(System.Convert.ToChar("."))
        _intDBVersionMajor = System.Convert.ToInt32(SplitString(0))
        _intDBVersionMinor = System.Convert.ToInt32(SplitString(1))
        _intDBVersionBuild = System.Convert.ToInt32(SplitString(2))

        'Need to cycle from DB version to the version of this file and run all update scripts
        Dim strDBVersion As String = String.Format("{0}.{1}.{2}", _intDBVersionMajor, _intDBVersionMinor, _intDBVersionBuild)
        Dim strDLLVersion As String = String.Format("{0}.{1}.{2}", VersionMajor, VersionMinor, VersionBuild)

        If TraceLog Then
            Dim oLog As New EVSATOLog
            oLog.WriteEntry("RSUpdate.CheckForUpdate", "DB Version", strDBVersion)
            oLog.WriteEntry("RSUpdate.CheckForUpdate", "DLL Version", strDLLVersion)
            oLog.Close()
        End If

        ' Both strings are rebuilt from integers, so input with leading zeros such as "01.2.3"
        ' still equals 1.2.3 and triggers no update.
        If strDBVersion <> strDLLVersion Then
            ' Example: database 1.2.5 and component 2.1.3 give 1.2.6 through 1.2.20, then builds
            ' 1-20 of minors 1.3 through 1.30, then 2.1.1 through 2.1.20. Builds in the
            ' component's own major are not limited by VersionBuild.
            If _intDBVersionMajor < Me.VersionMajor Then
                'Loop though each major number - 1 at a time
                For i = 1 To 10
                    If i = _intDBVersionMajor And i <= Me.VersionMajor Then
                        For j = 1 To 30
                            If (j = _intDBVersionMinor) Then
                                For k = 1 To 20
                                    If k > _intDBVersionBuild Then
                                        UpdateRS(String.Format("{0}.{1}.{2}", i, j, k))
                                    End If

                                Next
                            ElseIf (j > _intDBVersionMinor) Then
                                For k = 1 To 20
                                    UpdateRS(String.Format("{0}.{1}.{2}", i, j, k))
                                Next
                            End If
                        Next
                    ElseIf i > _intDBVersionMajor And i <= Me.VersionMajor Then
                        For j = 1 To 30
                            ' Majors below the component's major get all 30 minors. The
                            ' component's own major only gets minors up to VersionMinor.
                            If j <= Me.VersionMinor OrElse i < Me.VersionMajor Then
                                For k = 1 To 20
                                    UpdateRS(String.Format("{0}.{1}.{2}", i, j, k))
                                Next
                            End If

                        Next
                    End If
                Next
            ElseIf _intDBVersionMinor < Me.VersionMinor Then
                ' Example: database 1.2.18 and component 1.3.0 give 1.2.19 and 1.2.20, then builds
                ' 1-20 of every minor from 3 to 30. Minors here are not limited by VersionMinor.
                Dim iMajor As Integer = _intDBVersionMajor
                Dim iMinor As Integer
                Dim iBuild As Integer
                'Minor version is less then need update mnor versions
                For iMinor = 1 To 30
                    If iMinor >= _intDBVersionMinor Then
                        If _intDBVersionMajor = iMajor And _intDBVersionMinor = iMinor Then
                            For iBuild = _intDBVersionBuild + 1 To 20
                                UpdateRS(String.Format("{0}.{1}.{2}", iMajor, iMinor, iBuild))
                            Next
                        Else
                            For iBuild = 1 To 20
                                UpdateRS(String.Format("{0}.{1}.{2}", iMajor, iMinor, iBuild))
                            Next
                        End If
                    End If

                Next
            ElseIf _intDBVersionBuild < Me.VersionBuild Then
                'Build Version is less then need update build version
                Dim iMajor As Integer = _intDBVersionMajor
                Dim iMinor As Integer = _intDBVersionMinor
                Dim iBuild As Integer
                ' Example: database 1.2.3 and component 1.2.5 give 1.2.4 through 1.2.30.
                For iBuild = _intDBVersionBuild + 1 To 30
                    UpdateRS(String.Format("{0}.{1}.{2}", iMajor, iMinor, iBuild))
                Next
            End If
        End If
        ' Returns True whether or not any UpdateRS call was made.
        Return True
    End Function

End Class
