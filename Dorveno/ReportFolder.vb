Imports System.IO
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Web

Public Class ReportDBLogIn
    Private m_MyConnectionCollection As EVSATOConnectionCollection
    Private m_ConnectionState As Integer

    ''' <summary>
    ''' Logs every table in DatabaseTables in through a stored connection. Returns 1 as soon as a
    ''' table has no matching connection, and 0 once all tables are done. With no tables it returns
    ''' whatever the previous call on this instance left, since the state is reset only inside the
    ''' loop.
    ''' </summary>
    Public Function DoDBLogIn(ByRef DatabaseTables As CrystalDecisions.CrystalReports.Engine.Tables, Optional ByVal documentID As Integer = 0) As Integer
        Dim vTable As CrystalDecisions.CrystalReports.Engine.Table
        Dim vTableLogonInfo As CrystalDecisions.Shared.TableLogOnInfo
        Dim ObjConnection As EVSATOConnection

        Dim ConnectionNameDS As String
        Dim DocumentConnection As String
        Dim ConnectionNameFinal As String

        For Each vTable In DatabaseTables
            If RSCommon.IsTraceLogOn() Then
                Dim objEVSATOLog As New EVSATOLog
                objEVSATOLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Log On Server Name", vTable.LogOnInfo.ConnectionInfo.ServerName)
                objEVSATOLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Log On Database Name", vTable.LogOnInfo.ConnectionInfo.DatabaseName)
                objEVSATOLog.WriteEntry("ReportDBLogIn.DoDbLogIn", "Table Name", vTable.LogOnInfo.TableName)
                objEVSATOLog.Close()
            End If

            ' The connection collection is read from the database once per instance and reused by
            ' later calls.
            If m_MyConnectionCollection Is Nothing Then
                m_MyConnectionCollection = New EVSATOConnectionCollection
                m_MyConnectionCollection.GetFromDB()
            End If

            DocumentConnection = ""

            'get document id specific connection
            If vTable.LogOnInfo.ConnectionInfo.DatabaseName.Trim.Length > 0 Then
                ' Example: server "SRV1" and database "Sales" try "CrystalReport_SRV1_Sales"
                ' first, then fall back to "CrystalReport_SRV1". A blank database name tries only
                ' the server name.
                DocumentConnection = "CrystalReport_" & vTable.LogOnInfo.ConnectionInfo.ServerName & "_" & vTable.LogOnInfo.ConnectionInfo.DatabaseName
            End If

            'get datasouce specific connection
            ConnectionNameDS = "CrystalReport_" & vTable.LogOnInfo.ConnectionInfo.ServerName

            ConnectionNameFinal = ""
            'connection name - what ever there is connection for
            If DocumentConnection.Length > 0 AndAlso m_MyConnectionCollection.Contains(DocumentConnection) Then
                ConnectionNameFinal = DocumentConnection
            ElseIf m_MyConnectionCollection.Contains(ConnectionNameDS) Then
                ConnectionNameFinal = ConnectionNameDS
            End If

            ObjConnection = Nothing
            ObjConnection = m_MyConnectionCollection.Connection(ConnectionNameFinal)

            m_ConnectionState = 0

            ' No stored connection for this table: stop and report 1. Tables after this one are
            ' not logged in.
            If ObjConnection Is Nothing Then
                m_ConnectionState = 1
                Return (m_ConnectionState)
            Else
                'we have a connection
                vTableLogonInfo = vTable.LogOnInfo

                ' Only non-blank override values replace the server or database stored in the
                ' report.
                If ObjConnection.UseNewServer() Then
                    If ObjConnection.NewServerName.Trim.Length > 0 Then
                        vTableLogonInfo.ConnectionInfo.ServerName = ObjConnection.NewServerName
                    End If

                    If ObjConnection.NewDatabaseName.Trim.Length > 0 Then
                        vTableLogonInfo.ConnectionInfo.DatabaseName = ObjConnection.NewDatabaseName
                    End If
                End If

                vTableLogonInfo.ConnectionInfo.UserID = ObjConnection.UserId

                If RSCommon.IsEncryptPasswordsOn() Then
                    vTableLogonInfo.ConnectionInfo.Password = Crypto.DecryptData(ObjConnection.Password())
                Else
                    vTableLogonInfo.ConnectionInfo.Password = ObjConnection.Password()
                End If

                ' All ReportOptions rows are scanned, so if an option appears twice the last row
                ' read wins. A blank alternate value keeps the credential from the stored
                ' connection.
                If documentID > 0 Then
                    'document specific - alternate login for example
                    'get document details
                    Dim cmdOptionsSQL As String = "SELECT * FROM ReportOptions WHERE ReportID = " & documentID
                    Dim alternateLogin As String = ""
                    Dim alternatePassword As String = ""

                    Dim dtrOptions As OleDbDataReader = SQLHelper.GetDataReader(cmdOptionsSQL)
                    While (dtrOptions.Read())
                        If dtrOptions("OptionDescription").ToString = "AlternateDBLogin" Then
                            alternateLogin = dtrOptions("OptionValue").ToString
                        End If
                        If dtrOptions("OptionDescription").ToString = "AlternateDBPassword" Then
                            alternatePassword = dtrOptions("OptionValue").ToString
                        End If
                    End While
                    dtrOptions.Close()

                    If alternateLogin.Trim.Length > 0 Then
                        vTableLogonInfo.ConnectionInfo.UserID = alternateLogin
                    End If
                    If alternatePassword.Trim.Length > 0 Then
                        ' Alternate passwords follow the same encryption setting as connection
                        ' passwords when deciding whether to decrypt.
                        If RSCommon.IsEncryptPasswordsOn() Then
                            vTableLogonInfo.ConnectionInfo.Password = Crypto.DecryptData(alternatePassword)
                        Else
                            vTableLogonInfo.ConnectionInfo.Password = alternatePassword
                        End If
                    End If
                End If

                vTable.ApplyLogOnInfo(vTableLogonInfo)
            End If
        Next

        Return (m_ConnectionState)
    End Function

    ''' <summary>
    ''' Subreports are logged in without a documentID, so per-report alternate logins never apply to
    ''' them. Stops at the first subreport whose login returns non-zero and returns that code;
    ''' returns 0 when all succeed or there are no subreports.
    ''' </summary>
    Public Function SetDBLoginForSubReports(ByVal oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument) As Integer
        Dim obj As CrystalDecisions.CrystalReports.Engine.ReportObject
        Dim Sec As CrystalDecisions.CrystalReports.Engine.Section
        Dim secs As CrystalDecisions.CrystalReports.Engine.Sections

        Dim subobj As CrystalDecisions.CrystalReports.Engine.SubreportObject
        Dim subreport As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim loginResult As Integer = 0

        Dim SubReportCount As Integer = 1

        secs = oReport.ReportDefinition.Sections
        For Each Sec In secs
            For Each obj In Sec.ReportObjects
                If obj.Kind = CrystalDecisions.Shared.ReportObjectKind.SubreportObject Then
                    subobj = CType(obj, CrystalDecisions.CrystalReports.Engine.SubreportObject)
                    subreport = subobj.OpenSubreport(subobj.SubreportName)
                    If RSCommon.IsTraceLogOn() Then
                        Dim objEVSATOLog As New EVSATOLog()

                        Dim Comment As String = "ReportDBLogin.SetDBLoginForSubReports - Check the DB Login for subreport " & SubReportCount.ToString
                        objEVSATOLog.WriteComment(Comment)
                        objEVSATOLog.Close()

                    End If

                    loginResult = DoDBLogIn(subreport.Database.Tables)
                    If loginResult <> 0 Then
                        Return loginResult
                    End If

                    ' The counter only labels trace entries; it advances after each successful
                    ' login.
                    SubReportCount = SubReportCount + 1
                End If
            Next obj
        Next Sec

        Return loginResult
    End Function

End Class

Public Class ReportFolder
    Implements System.IComparable

    Private m_PhysicalPath As String
    Private m_ReportListImage As String
    Private _FolderId As Integer
    Private _ParentID As Integer
    Private _FolderName As String
    Private _FolderDescription As String
    Private _RoleId As Integer
    Private _Role As String
    Private _SharedFolder As Boolean
    Private _IsSelected As Boolean

    ''' <summary>
    ''' An Implementation of the IComparable interface that does very basic sorting of file and folder names
    ''' </summary>
    ''' <param name="obj">Represents any object that contains a FolderName property (e.g. ReportFolder)</param>
    ''' <returns>0 if equal, -1 if the FolderName is less, 1 if the FolderName is greater</returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        ' obj must be a ReportFolder: another type throws InvalidCastException, and Nothing throws
        ' on the FolderName read. Comparer.Default compares strings case-sensitively using the
        ' current culture, and sorts a null FolderName before any name.
        Dim FolderCompare As ReportFolder

        FolderCompare = CType(obj, ReportFolder)

        Return System.Collections.Comparer.Default.Compare(Me.FolderName, FolderCompare.FolderName)
    End Function

    Public Property FolderId() As Integer
        Get
            Return Me._FolderId
        End Get
        Set(ByVal value As Integer)
            Me._FolderId = value
        End Set
    End Property

    Public Property ParentID() As Integer
        Get
            Return Me._ParentID
        End Get
        Set(ByVal value As Integer)
            Me._ParentID = value
        End Set
    End Property

    Public Property FolderName() As String
        Get
            Return Me._FolderName
        End Get
        Set(ByVal value As String)
            Me._FolderName = value
        End Set
    End Property

    Public Property FolderDescription() As String
        Get
            Return _FolderDescription
        End Get
        Set(ByVal value As String)
            _FolderDescription = value
        End Set
    End Property

    Public Property RoleId() As Integer
        Get
            Return Me._RoleId
        End Get
        Set(ByVal value As Integer)
            Me._RoleId = value
        End Set
    End Property

    Public Property Role() As String
        Get
            Return Me._Role
        End Get
        Set(ByVal value As String)
            Me._Role = value
        End Set
    End Property

    Public Property SharedFolder() As Boolean
        Get
            Return Me._SharedFolder
        End Get
        Set(ByVal value As Boolean)
            Me._SharedFolder = value
        End Set
    End Property

    Public ReadOnly Property PhysicalPath() As String
        Get
            ' Recomputed on every read, costing one database query per folder level; the result
            ' ends with a backslash.
            Me.m_PhysicalPath = Me.GetPath(Me.FolderId)

            Return Me.m_PhysicalPath
        End Get
    End Property

    Public Property IsSelected() As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            _IsSelected = value
        End Set
    End Property

    Public ReadOnly Property ReportListHref() As String
        Get
            Return "Home.aspx?Folder=" & Me.FolderName
        End Get
    End Property

    Public ReadOnly Property ReportAdminListHref() As String
        Get
            Return "ReportAdministration.aspx?Folder=" & Me.FolderName
        End Get
    End Property

    Public ReadOnly Property ReportListImage() As String
        Get
            If Me.IsSelected Then
                Me.m_ReportListImage = "Images/folderopen.gif"
            Else
                Me.m_ReportListImage = "Images/folder.gif"
            End If

            Return Me.m_ReportListImage
        End Get
    End Property

    Public ReadOnly Property RowSecurityOnClick() As String
        Get
            ' Folder and role names are script-escaped.
            Dim clickScript As String = String.Format("rsLookup('{0}'", HttpUtility.JavaScriptStringEncode(Me.FolderName))
            ' In Visual Basic a string compared with Nothing is treated as empty, so an empty Role
            ' also omits the second argument. Example: rsLookup('Invoices', 'Admins').
            If Me.Role <> Nothing Then
                clickScript += String.Format(", '{0}'", HttpUtility.JavaScriptStringEncode(Me.Role))
            End If
            clickScript += ")"

            Return clickScript
        End Get
    End Property

    Sub New()
        FolderDescription = ""
        IsSelected = False
    End Sub

    Sub New(ByVal FolderID As Integer, ByVal ParentID As Integer, ByVal FolderName As String, ByVal FolderDescription As String, ByVal SharedFolder As Boolean)
        Me.FolderDescription = ""

        Me.FolderId = FolderID
        Me.ParentID = ParentID
        Me.FolderName = FolderName
        Me.FolderDescription = FolderDescription
        Me.SharedFolder = SharedFolder
    End Sub

    Sub New(ByVal FolderID As Integer, ByVal ParentID As Integer, ByVal FolderName As String, ByVal FolderDescription As String, ByVal IsSelected As Boolean, ByVal SharedFolder As Boolean)
        Me.FolderDescription = ""

        Me.FolderId = FolderID
        Me.ParentID = ParentID
        Me.FolderName = FolderName
        Me.FolderDescription = FolderDescription
        Me.IsSelected = IsSelected
        Me.SharedFolder = SharedFolder
    End Sub

    ''' <summary>
    ''' Overload resolution picks this constructor for an Integer fifth argument and the IsSelected
    ''' one for a Boolean.
    ''' </summary>
    Sub New(ByVal FolderId As Integer, ByVal ParentID As Integer, ByVal FolderName As String, ByVal FolderDescription As String, ByVal RoleId As Integer, ByVal SharedFolder As Boolean)
        Me.FolderDescription = ""

        Me.FolderId = FolderId
        Me.ParentID = ParentID
        Me.FolderName = FolderName
        Me.FolderDescription = FolderDescription
        Me.RoleId = RoleId
        Me.SharedFolder = SharedFolder
    End Sub


    ''' <summary>
    ''' Returns the physical path on disk for a given FolderID
    ''' </summary>
    ''' <param name="FolderID" >The FolderID to find the matching folder name for</param>
    ''' <returns>String representation of the matching physical path</returns>
    ''' <remarks></remarks>
    Private Shared Function GetPath(ByVal FolderID As Integer) As String
        ' Example: BasePath "D:\Portal" and folder Invoices2008 under Invoices under the root give
        ' "D:\Portal\ReportFolders\Invoices\Invoices2008\". The root name is dropped, and an
        ' unknown FolderID leaves the relative part empty.
        Return String.Format("{0}\ReportFolders\{1}\", ConfigurationSettings.AppSettings("BasePath"), GetFullFolderPath(FolderID, False, "\"))
    End Function

    ''' <summary>
    ''' Returns true if the given path lies below the ReportFolders base folder
    ''' </summary>
    Private Shared Function IsWithinReportFolders(ByVal folderPath As String) As Boolean
        Dim baseFolder As String = IO.Path.GetFullPath(String.Format("{0}\ReportFolders\", ConfigurationSettings.AppSettings("BasePath")))
        Dim fullPath As String = IO.Path.GetFullPath(folderPath)

        ' Both paths are normalised first, so ".." segments in a folder name are resolved before
        ' the check. The base ends in a separator, so a sibling such as "ReportFolders2" does not
        ' match, and the length test rejects the base folder itself.
        Return fullPath.StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase) AndAlso fullPath.Length > baseFolder.Length
    End Function


    ''' <summary>
    ''' Copy a directory to another location including its subflders
    ''' </summary>
    ''' <param name="sourcePath">The patl to copy</param>
    ''' <param name="destPath">The destibation of the copy operation</param>
    ''' <remarks></remarks>
    Private Shared Sub CopyDirectory(ByVal sourcePath As String, ByVal destPath As String, ByVal overwrite As Boolean)
        Dim directory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(sourcePath)
        Dim newDirectory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(destPath)

        ' A missing source copies nothing and raises no error. Files already in the destination
        ' that are not in the source are kept.
        If directory.Exists Then
            If Not newDirectory.Exists Then
                newDirectory.Create()
            End If

            'copy files
            For Each file As System.IO.FileInfo In directory.GetFiles
                If overwrite Then
                    file.CopyTo(IO.Path.Combine(newDirectory.FullName, file.Name), True)
                Else
                    If Not file.Exists Then
                        file.CopyTo(IO.Path.Combine(newDirectory.FullName, file.Name), False)
                    Else
                        'leave the file...
                    End If
                End If
            Next

            'copy sub directories
            For Each childdirectory As System.IO.DirectoryInfo In directory.GetDirectories
                CopyDirectory(childdirectory.FullName, IO.Path.Combine(newDirectory.FullName, childdirectory.Name), overwrite)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Return the name of the root folder
    ''' </summary>
    ''' <returns>The root folder as a string</returns>
    ''' <remarks></remarks>
    Public Shared Function GetRootFolderName() As String
        'There is only one root folder so a DataReader is posible
        Dim cmdFolder As OleDbDataReader
        Dim sql As String
        Dim Folder As String

        ' The root is the row with a null ParentID. If several rows match, the last one read wins;
        ' if none match, the name is empty.
        sql = "SELECT Folder FROM Folders WHERE ParentID IS NULL"
        cmdFolder = SQLHelper.GetDataReader(sql)

        Folder = ""
        While (cmdFolder.Read())
            Folder = cmdFolder.Item("Folder").ToString()
        End While
        cmdFolder.Close()

        Return Folder
    End Function

    ''' <summary>
    ''' Return the ID of the root folder
    ''' </summary>
    ''' <returns>The Root Folder as an integer</returns>
    ''' <remarks></remarks>
    Public Shared Function GetRootFolderID() As Integer
        'There is only one root folder so a DataReader is posible
        Dim cmdId As OleDbDataReader
        Dim sql As String
        Dim intRootFolderId As Integer

        ' If several roots exist, the last one read wins; if none exist, the result is 0.
        sql = "SELECT FolderID FROM Folders WHERE ParentID IS NULL"
        cmdId = SQLHelper.GetDataReader(sql)

        intRootFolderId = 0
        While (cmdId.Read())
            intRootFolderId = CInt(cmdId.Item("FolderID"))
        End While
        cmdId.Close()

        Return intRootFolderId
    End Function

    Public Shared Function GetSharedFolderID() As Integer
        'There is only one shared folder so a DataReader is posible
        Dim cmdId As OleDbDataReader
        Dim sql As String
        Dim sharedFolderId As Integer

        ' Returns 0 when no folder is marked shared; with several, the last one read wins.
        sql = "SELECT FolderID FROM Folders WHERE SharedFolder = " & DBColumnData.FormatBoolean(True)
        cmdId = SQLHelper.GetDataReader(sql)

        sharedFolderId = 0
        While (cmdId.Read())
            sharedFolderId = CInt(cmdId.Item("FolderID"))
        End While
        cmdId.Close()

        Return sharedFolderId
    End Function

    ''' <summary>
    ''' Returns a String that represents the full folder path based on the ParentID
    ''' </summary>
    ''' <param name="FolderName">The FolderName of the item being processed. e.g. Dorveno/Invoices/InvoicesShared would be "InvoicesShared"</param>
    ''' <param name="ParentID">The ParentID of the item being processed. e.g. Dorveno/Invoices/InvoicesShared would be "Invoices"</param>
    ''' <param name="SlashType">The type of slash to join the hierarchy together. e.g. "/" or "\"</param>
    ''' <returns>String representing the full folder path below the Root. E.g. "Dorveno/Invoices/InvoicesSHared"</returns>
    ''' <remarks>Not recommended for use as the slash type may be removed in future version.</remarks>
    Public Shared Function GetFullFolderPath(ByVal FolderName As String, ByVal ParentID As Integer, Optional ByVal SlashType As String = "/") As String
        Dim FolderPath As String = FolderName

        If ParentID > 0 Then
            ' The chain must end at a folder whose ParentID is null or not positive; a cycle in
            ' ParentID values would keep this loop running forever. Example: Invoices2008 under
            ' Invoices under root Reports gives "Reports/Invoices/Invoices2008".
            Do While ParentID > 0
                Dim objReportFolder As ReportFolder
                objReportFolder = GetFolderByParentID(ParentID)

                If objReportFolder Is Nothing Then
                    ' A missing ancestor means the chain is broken, so every folder whose ParentID
                    ' is the missing ID is removed from the database (disk folders are left alone)
                    ' and an empty path is returned. This read can therefore write to the
                    ' database.
                    DeleteFromDBByParentID(ParentID)
                    Return ""
                End If

                ParentID = objReportFolder.ParentID

                FolderPath = objReportFolder.FolderName & SlashType & FolderPath
            Loop
        End If

        Return FolderPath
    End Function

    ''' <summary>
    ''' Returns a String that represents the full folder path based on the ParentID
    ''' </summary>
    ''' <param name="FolderName">The FolderName of the item being processed e.g. Dorveno/Invoices/InvoicesShared would be "InvoicesShared"</param>
    ''' <param name="ParentID">The ParentID of the item being processed e.g. Dorveno/Invoices/InvoicesShared would be "Invoices"</param>
    ''' <param name="WithDorvenoPrefix">Boolean to include "Dorveno prefix on folder path e.g. "Dorveno/Invoices/InvoicesSHared"</param>
    ''' <param name="SlashType">The type of slash to join the hierarchy together e.g. "/" or "\"</param>
    ''' <returns></returns>
    ''' <remarks>Not recommended for use as the slash type may be removed in future version.</remarks>
    Public Shared Function GetFullFolderPath(ByVal FolderName As String, ByVal ParentID As Integer, ByVal WithDorvenoPrefix As Boolean, Optional ByVal SlashType As String = "/") As String
        Dim FolderPath As String = FolderName

        If ParentID > 0 Then
            Do While ParentID > 0
                Dim objReportFolder As ReportFolder
                objReportFolder = GetFolderByParentID(ParentID)

                If objReportFolder Is Nothing Then
                    ' Same orphan cleanup as the shorter overload: rows under the missing ID are
                    ' deleted from the database and an empty path is returned.
                    DeleteFromDBByParentID(ParentID)
                    Return ""
                End If

                ParentID = objReportFolder.ParentID

                FolderPath = objReportFolder.FolderName & SlashType & FolderPath
            Loop
        End If

        If WithDorvenoPrefix = False Then
            Dim rootFolderName As String
            rootFolderName = GetRootFolderName()

            ' Strips the root name and the one separator after it, so
            ' "Reports\Invoices\Invoices2008" becomes "Invoices\Invoices2008". An empty path from
            ' a broken chain does not match and stays empty.
            If FolderPath.StartsWith(rootFolderName) Then
                FolderPath = FolderPath.Substring(Math.Min(rootFolderName.Length + 1, FolderPath.Length))
            End If
        End If

        Return FolderPath
    End Function

    ''' <summary>
    ''' Returns a String that represents the full folder path based on the ParentID
    ''' </summary>
    ''' <param name="FolderID">The ParentID of the item being processed e.g. Dorveno/Invoices/InvoicesShared would be "Invoices"</param>
    ''' <param name="WithDorvenoPrefix">Boolean to include "Dorveno prefix on folder path e.g. "Dorveno/Invoices/InvoicesSHared"</param>
    ''' <param name="SlashType">The type of slash to join the hierarchy together e.g. "/" or "\"</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFullFolderPath(ByVal FolderID As Integer, ByVal WithDorvenoPrefix As Boolean, Optional ByVal SlashType As String = "/") As String
        Dim FolderPath As String
        Dim reportFolder As ReportFolder

        ' An unknown FolderID gives an empty path.
        reportFolder = GetFolderByFolderID(FolderID)

        If Not reportFolder Is Nothing Then
            FolderPath = GetFullFolderPath(reportFolder.FolderName, reportFolder.ParentID, WithDorvenoPrefix, SlashType)
        Else
            FolderPath = ""
        End If

        Return FolderPath
    End Function


#Region " Classic ASP Database functions "

    ''' <summary>
    ''' Return a filled ReportFolder object for a given FolderID
    ''' </summary>
    ''' <param name="FolderID">The FolderID of the item being processed</param>
    ''' <returns>A filled ReportFolder object</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFolderByFolderID(ByVal FolderID As Integer) As ReportFolder
        Dim cmdReportFolder As OleDbDataReader
        Dim sql As String
        Dim objReportFolder As ReportFolder
        Dim intParentID As Integer
        Dim strFolder As String
        Dim strFolderDescription As String
        Dim blnSharedFolder As Boolean

        sql = "SELECT * FROM Folders WHERE FolderID = " & FolderID
        cmdReportFolder = SQLHelper.GetDataReader(sql)

        objReportFolder = Nothing

        intParentID = 0
        While (cmdReportFolder.Read())
            ' A null ParentID marks the root and is stored as 0, which ends the walk in
            ' GetFullFolderPath. Returns Nothing when no row matches, and a null SharedFolder
            ' reads as False.
            If IsDBNull(cmdReportFolder.Item("ParentID")) Then
                intParentID = 0
            Else
                intParentID = CInt(cmdReportFolder.Item("ParentID"))
            End If

            strFolder = cmdReportFolder.Item("Folder").ToString()

            strFolderDescription = ""
            If Not IsDBNull(cmdReportFolder.Item("FolderDescription")) Then
                strFolderDescription = cmdReportFolder.Item("FolderDescription").ToString()
            End If

            If Not IsDBNull(cmdReportFolder.Item("SharedFolder")) Then
                blnSharedFolder = CBool(cmdReportFolder.Item("SharedFolder"))
            End If

            objReportFolder = New ReportFolder(FolderID, intParentID, strFolder, strFolderDescription, blnSharedFolder)
        End While
        cmdReportFolder.Close()

        Return objReportFolder
    End Function

    Public Shared Function GetFolderByParentID(ByVal ParentID As Integer) As ReportFolder
        Dim cmdReportFolder As OleDbDataReader
        Dim sql As String
        Dim objReportFolder As ReportFolder
        Dim intFolderID As Integer
        Dim intParentID As Integer
        Dim strFolder As String
        Dim strFolderDescription As String
        Dim blnSharedFolder As Boolean

        ' Loads the folder whose FolderID equals ParentID, that is the parent row itself. Returns
        ' Nothing when that row is gone.
        sql = "SELECT * FROM Folders WHERE FolderID = " & ParentID
        cmdReportFolder = SQLHelper.GetDataReader(sql)

        objReportFolder = Nothing

        While (cmdReportFolder.Read())
            intFolderID = CInt(cmdReportFolder.Item("FolderID"))

            intParentID = 0
            If IsDBNull(cmdReportFolder.Item("ParentID")) Then
                intParentID = 0
            Else
                intParentID = CInt(cmdReportFolder.Item("ParentID"))
            End If

            strFolder = cmdReportFolder.Item("Folder").ToString()

            strFolderDescription = ""
            If Not IsDBNull(cmdReportFolder.Item("FolderDescription")) Then
                strFolderDescription = cmdReportFolder.Item("FolderDescription").ToString()
            End If

            If Not IsDBNull(cmdReportFolder.Item("SharedFolder")) Then
                blnSharedFolder = CBool(cmdReportFolder.Item("SharedFolder"))
            End If

            objReportFolder = New ReportFolder(intFolderID, intParentID, strFolder, strFolderDescription, blnSharedFolder)
        End While
        cmdReportFolder.Close()

        Return objReportFolder
    End Function

    Public Shared Function IsAuthorizedFolder(ByVal FolderID As Integer, ByVal UserID As Integer) As Boolean
        Dim strSQL As String = ""
        Dim cmdSQL As OleDbDataReader
        Dim blnAuthorized As Boolean

        'Which Security are we using Rice bowl or FolderSecurity
        Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
        Dim oReportConstant As ReportConstant

        ' Needs a current HTTP request with ReportConstant in session; outside a request, or
        ' without that session item, this throws.
        oReportConstant = CType(context.Session.Item("ReportConstant"), ReportConstant)

        ' With folder security, the user is authorized when any of their roles has a
        ' FolderSecurity row for the folder. Otherwise any existing folder is authorized and
        ' UserID is not used.
        If oReportConstant.UseFolderSecurity = True Then
            'Done using FolderSecurity
            strSQL = String.Format("SELECT DISTINCT UserRoles.UserID, FolderSecurity.FolderID FROM UserRoles INNER JOIN FolderSecurity ON UserRoles.RoleID = FolderSecurity.RoleID WHERE UserRoles.UserID = {0} AND FolderSecurity.FolderID = {1}", UserID, FolderID)
        Else
            'Use the Folder
            strSQL = "SELECT FolderID, Folder FROM Folders WHERE FolderID = " & FolderID
        End If

        cmdSQL = SQLHelper.GetDataReader(strSQL)

        blnAuthorized = False
        While (cmdSQL.Read())
            blnAuthorized = True
        End While
        cmdSQL.Close()

        Return blnAuthorized
    End Function

#End Region

    ''' <summary>
    ''' Returns true or false depending on if a physical folder exists for a given FolderID
    ''' </summary>
    ''' <param name="FolderID">The FolderID to check for a physical file e.g 1 or 2</param>
    ''' <returns>Boolean value representing if a physical is present</returns>
    ''' <remarks></remarks>
    Public Shared Function FolderExistsOnDisk(ByVal FolderID As Integer) As Boolean
        Dim di As DirectoryInfo = New DirectoryInfo(ReportFolder.GetPath(FolderID))

        Return di.Exists
    End Function

#Region " CRUD - Insert, Update and Delete "

    ''' <summary>
    ''' Insert a new ReportFolder into the database
    ''' </summary>
    ''' <param name="FolderName">Represents the name of the new folder e.g. "Dorveno/Invoices/Invoices2008" would be "Invoices2008"</param>
    ''' <param name="ParentID">Represents the parent of the new folder e.g. e.g. "Dorveno/Invoices/Invoices2008" would be "Invoices"</param>
    ''' <param name="FolderDescription">Represents the description of the new folder e.g. "The 2008 folder for invoices"</param>
    ''' <param name="oUser">The user specific administrator role to select from</param>
    ''' <returns>The ID of the inserted folder</returns>
    ''' <remarks></remarks>
    Public Shared Function InsertIntoDB(ByVal FolderName As String, ByVal ParentID As Integer, ByVal FolderDescription As String, ByVal oUser As EVSATOUser) As Integer
        Dim strPath As String

        strPath = String.Format("{0}\ReportFolders\{1}", ConfigurationSettings.AppSettings("BasePath"), GetFullFolderPath(FolderName, ParentID, False, "\"))

        ' A broken parent chain yields an empty relative path, which resolves to the base folder
        ' itself and is rejected here.
        If Not IsWithinReportFolders(strPath) Then
            Throw New ArgumentException("Invalid folder name.", "FolderName")
        End If

        ' The directory is created before the database row, so it stays on disk if the insert
        ' below fails; an existing directory is reused.
        If Not Directory.Exists(strPath) Then
            Directory.CreateDirectory(strPath)
        End If

        ' New folders are never created as the shared folder.
        Dim sqlCmd As String = String.Format("INSERT INTO Folders (ParentID, Folder, FolderDescription, SharedFolder) VALUES ({0}, {1}, {2}, {3})", ParentID, DBColumnData.FormatStringForSQL(FolderName), DBColumnData.FormatStringForSQL(FolderDescription), DBColumnData.FormatBoolean(False))

        Dim intFolderID As Integer = SQLHelper.ExecuteInsert(sqlCmd)

        'Add the SuperUser Role to the newly created Folder
        Dim objRoles As EVSATORoleCollection = New EVSATORoleCollection()

        ' Only super users and administrators get FolderSecurity rows for the new folder; for any
        ' other user the loop below inserts nothing.
        If oUser.IsSuperUser Then
            objRoles.GetFromDB(EVSATORoleCollection.RoleType.SuperUser)
        ElseIf oUser.IsAdministrator Then
            ' Administrators get the admin roles they already hold on the parent folder.
            objRoles.GetAdminRolesForFolder(oUser.UserID, ParentID)
        End If

        Dim roleId As Integer
        Dim Role As EVSATORole

        For Each Role In objRoles
            roleId = Role.RoleID
            FolderSecurity.InsertIntoDB(roleId, intFolderID)
        Next

        Return (intFolderID)
    End Function

    ''' <summary>
    ''' Updates a ReportFolder in the database and on disk
    ''' </summary>
    ''' <param name="FolderID">The FolderID representing the selected item e.g. 2</param>
    ''' <param name="FolderName">Represents the name of the new folder e.g. "Dorveno/Invoices/Invoices2008" would be "Invoices2008"</param>
    ''' <param name="ParentID">Represents the parent of the new folder e.g. "Dorveno/Invoices/Invoices2008" would be "Invoices"</param>
    ''' <param name="FolderDescription">Represents the description of the new folder e.g. "The 2008 folder for invoices"</param>
    ''' <remarks></remarks>
    Public Shared Sub UpdateFolder(ByVal FolderID As Integer, ByVal FolderName As String, ByVal ParentID As Integer, ByVal FolderDescription As String)
        ' FolderID must exist; GetFolderByFolderID returns Nothing otherwise and the comparisons
        ' below would throw.
        Dim objReportFolder As ReportFolder = GetFolderByFolderID(FolderID)
        Dim rootFolderID As Integer = ReportFolder.GetRootFolderID()
        Dim strSQL As String = ""

        ' Validation runs only for a changed name or parent, and never for the root folder. An
        ' exception here reaches the caller; the checks inside the Try blocks below are caught and
        ' logged instead.
        If FolderID <> rootFolderID AndAlso (objReportFolder.ParentID <> ParentID OrElse objReportFolder.FolderName <> FolderName) Then
            If Not IsWithinReportFolders(String.Format("{0}\ReportFolders\{1}", ConfigurationSettings.AppSettings("BasePath"), GetFullFolderPath(FolderName, ParentID, False, "\"))) Then
                Throw New ArgumentException("Invalid folder name.", "FolderName")
            End If
        End If

        'Check to see if we are moving the folder
        Dim FolderMoveError As Boolean = False


        ' The move is attempted with the old FolderName, from the old parent to the new one.
        ' Failures are logged and not rethrown; the database update at the end then keeps the old
        ' parent and name.
        If objReportFolder.ParentID <> ParentID Then
            Dim currentPath As String = ""
            Dim newPath As String = ""

            Try
                currentPath = String.Format("{0}\ReportFolders\{1}", ConfigurationSettings.AppSettings("BasePath"), GetFullFolderPath(objReportFolder.FolderName, objReportFolder.ParentID, False, "\"))
                newPath = String.Format("{0}\ReportFolders\{1}", ConfigurationSettings.AppSettings("BasePath"), GetFullFolderPath(objReportFolder.FolderName, ParentID, False, "\"))

                If Not (IsWithinReportFolders(currentPath) AndAlso IsWithinReportFolders(newPath)) Then
                    Throw New ArgumentException("Invalid folder name.", "FolderName")
                End If

                Directory.Move(currentPath, newPath)

                Dim objEVSATOLog As New EVSATOLog
                objEVSATOLog.WriteComment(String.Format("Moved folder from {0} to {1}", currentPath, newPath))
                objEVSATOLog.Close()
            Catch ex As Exception
                FolderMoveError = True
                ' Keep the stored parent and name matching the directory on disk
                ParentID = objReportFolder.ParentID
                FolderName = objReportFolder.FolderName
                Dim currentException As Exception

                Dim objEVSATOLog As New EVSATOLog
                objEVSATOLog.WriteEntry("ReportFolder.UpdateFolder", "Error moving the folder", String.Format("Moving from {0} to {1}", currentPath, newPath))
                objEVSATOLog.WriteEntry("ReportFolder.UpdateFolder", "Exception", ex.Message)

                currentException = ex.InnerException
                While Not (currentException Is Nothing)
                    objEVSATOLog.WriteEntry("ReportFolder.UpdateFolder", "InnerException", currentException.Message)
                    currentException = currentException.InnerException
                End While

                objEVSATOLog.WriteEntry("ReportFolder.UpdateFolder", "StackTrace", ex.StackTrace)
                objEVSATOLog.Close()
            End Try
        End If

        'Check to see if we are renaming the folder, we only want to rename the folder if the moving process was successful
        If FolderMoveError = False AndAlso objReportFolder.FolderName <> FolderName AndAlso FolderID <> rootFolderID Then
            Dim currentPath As String = ""
            Dim newPath As String = ""

            Try
                currentPath = String.Format("{0}\ReportFolders\{1}", ConfigurationSettings.AppSettings("BasePath"), GetFullFolderPath(objReportFolder.FolderName, ParentID, False, "\"))
                newPath = String.Format("{0}\ReportFolders\{1}", ConfigurationSettings.AppSettings("BasePath"), GetFullFolderPath(FolderName, ParentID, False, "\"))

                If Not (IsWithinReportFolders(currentPath) AndAlso IsWithinReportFolders(newPath)) Then
                    Throw New ArgumentException("Invalid folder name.", "FolderName")
                End If

                'A rename is a copy then delete as we cannot move to the same folder name
                ReportFolder.CopyDirectory(currentPath, newPath, True)
                Dim di As DirectoryInfo = New DirectoryInfo(currentPath)
                ' The source is removed only after a full copy, so a copy failure leaves the old
                ' directory in place.
                di.Delete(True)

                Dim objEVSATOLog As New EVSATOLog
                objEVSATOLog.WriteComment(String.Format("Renamed folder from {0} to {1}", currentPath, newPath))
                objEVSATOLog.Close()
            Catch ex As Exception
                ' Keep the stored name matching the directory on disk
                FolderName = objReportFolder.FolderName
                Dim currentException As Exception

                Dim objEVSATOLog As New EVSATOLog
                objEVSATOLog.WriteEntry("ReportFolder.UpdateFolder", "Error renaming the folder", String.Format("Renaming from {0} to {1}", currentPath, newPath))
                objEVSATOLog.WriteEntry("ReportFolder.UpdateFolder", "Exception", ex.Message)

                currentException = ex.InnerException
                While Not (currentException Is Nothing)
                    objEVSATOLog.WriteEntry("ReportFolder.UpdateFolder", "InnerException", currentException.Message)
                    currentException = currentException.InnerException
                End While

                objEVSATOLog.WriteEntry("ReportFolder.UpdateFolder", "StackTrace", ex.StackTrace)
                objEVSATOLog.Close()
            End Try
        End If

        'Only update the Folder title if we are not actually changing the root folder
        If FolderID <> rootFolderID Then
            strSQL = String.Format("UPDATE Folders SET Folders.ParentID = {0}, Folders.Folder = {1} , Folders.FolderDescription = {2} WHERE Folders.FolderID = {3}", ParentID, DBColumnData.FormatStringForSQL(FolderName), DBColumnData.FormatStringForSQL(FolderDescription), FolderID)
        Else
            'Root folder is special case
            strSQL = String.Format("UPDATE Folders SET Folders.Folder = {0} WHERE Folders.FolderID = {1}", DBColumnData.FormatStringForSQL(FolderName), FolderID)
        End If

        SQLHelper.ExecuteSQLCommand(strSQL)
    End Sub

    ''' <summary>
    ''' Deletes a FolderID form disk and the database
    ''' </summary>
    ''' <param name="FolderID">The ID of the folder to delete e.g. 1</param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteFromDB(ByVal FolderId As Integer, Optional ByVal DeletePhysicalFolder As Boolean = True)
        ' Deletes descendants first, then this folder's directory and rows. Errors are logged and
        ' never thrown to the caller.
        Dim sql As String
        Dim cmdChildFolders As OleDbDataReader

        'Delete the folders that are contained in this folder
        sql = "SELECT FolderID FROM Folders WHERE ParentID = " & FolderId
        cmdChildFolders = SQLHelper.GetDataReader(sql)

        'Flag to determine if the folder deletion was successful
        Dim folderDeleteError As Boolean = False
        Dim childFolderId As Integer

        While (cmdChildFolders.Read())
            childFolderId = System.Convert.ToInt32(cmdChildFolders.Item("FolderID"))

            ' Children are removed from the database only, because the recursive delete of this
            ' folder's directory below also removes their directories. Their rows are gone even if
            ' this folder's own disk delete later fails.
            ReportFolder.DeleteFromDB(childFolderId, False)
        End While
        cmdChildFolders.Close()

        'Only delete the folder if delete is set to true
        If DeletePhysicalFolder = True Then
            Dim path As String = ReportFolder.GetPath(FolderId)

            ' The path guard keeps the recursive delete inside the ReportFolders base. A missing
            ' directory is skipped without setting the error flag.
            If IsWithinReportFolders(path) AndAlso Directory.Exists(path) Then
                Try
                    Dim di As DirectoryInfo = New DirectoryInfo(path)

                    di.Delete(True)

                    Dim objEVSATOLog As New EVSATOLog
                    objEVSATOLog.WriteComment("Folder deleted from " & path)
                    objEVSATOLog.Close()
                Catch ex As Exception
                    ' A failed disk delete keeps this folder's database row, security and reports,
                    ' so the row still points at what is left on disk.
                    folderDeleteError = True
                    Dim excp As Exception

                    Dim message As String = ""

                    Dim objEVSATOLog As New EVSATOLog
                    objEVSATOLog.WriteComment("ReportFolder_DeleteFromDB - Error deleting the folder - " & path)
                    objEVSATOLog.WriteEntry("ReportFolder_DeleteFromDB", "Error:", ex.Message)
                    excp = ex.InnerException

                    While Not excp Is Nothing
                        message += String.Format("{0}{0}Inner Exception: {1}{0}{0}Source: {2}", vbCrLf, excp.Message, excp.Source)
                        excp = excp.InnerException
                    End While

                    If message.Trim().Length > 0 Then
                        objEVSATOLog.WriteEntry("ReportFolder_DeleteFromDB", "InnerException", message)
                    End If

                    objEVSATOLog.WriteEntry("ReportFolder_DeleteFromDB", "StackTrace", ex.StackTrace)
                    objEVSATOLog.Close()
                End Try
            End If
        End If

        'Remove the folder reference from the database
        Dim i As Integer = 0
        ' Dependents are removed before the Folders row. An exception part way leaves the earlier
        ' deletes in place, and it is logged, not rethrown.
        If Not folderDeleteError Then
            Try
                'Remove the FolderSecurity
                sql = "DELETE FROM FolderSecurity WHERE FolderID = " & FolderId
                i = SQLHelper.ExecuteSQLCommand(sql)

                'Remove Row Level Security
                sql = "DELETE FROM RowSecurity WHERE FolderID = " & FolderId
                i = SQLHelper.ExecuteSQLCommand(sql)

                'Delete all the reports in the folder
                sql = "SELECT ReportID FROM Reports WHERE FolderID = " & FolderId
                Dim cmdReports As OleDbDataReader = SQLHelper.GetDataReader(sql)

                Dim reportId As Integer

                While (cmdReports.Read())
                    reportId = CInt(cmdReports.Item("ReportID"))

                    Dim rp As Report = New Report()
                    rp.DeleteFromDb(reportId)
                End While
                cmdReports.Close()

                'Delete the Folder Reference at last
                sql = "DELETE FROM Folders WHERE FolderID = " & FolderId
                i = SQLHelper.ExecuteSQLCommand(sql)

                Dim objEVSATOLog As New EVSATOLog
                objEVSATOLog.WriteComment("Folder deleted from database, FolderID: " & FolderId)
                objEVSATOLog.Close()
            Catch ex As Exception
                Dim excp As Exception

                Dim objEVSATOLog As New EVSATOLog
                objEVSATOLog.WriteEntry("ReportFolder.DeleteFromDB", "Error deleting folder from the databaase: ", FolderId.ToString())
                objEVSATOLog.WriteEntry("ReportFolder.DeleteFromDB", "SQL", sql)
                objEVSATOLog.WriteEntry("ReportFolder.DeleteFromDB", "Exception", ex.Message)

                excp = ex.InnerException
                While Not (excp Is Nothing)
                    objEVSATOLog.WriteEntry("ReportFolder.DeleteFromDB", "InnerException", excp.Message)
                    excp = excp.InnerException
                End While

                objEVSATOLog.WriteEntry("ReportFolder.DeleteFromDB", "StackTrace", ex.StackTrace)
                objEVSATOLog.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Database only: folders below ParentID and their descendants lose their rows, reports and
    ''' security, but no directory is deleted.
    ''' </summary>
    Public Shared Sub DeleteFromDBByParentID(ByVal ParentID As Integer)
        Dim sql As String
        Dim cmdChildFolders As OleDbDataReader

        'Delete the folders that are contained in this folder
        sql = "SELECT FolderID FROM Folders WHERE ParentID = " & ParentID
        cmdChildFolders = SQLHelper.GetDataReader(sql)

        Dim childFolderId As Integer

        While (cmdChildFolders.Read())
            childFolderId = System.Convert.ToInt32(cmdChildFolders.Item("FolderID"))

            ReportFolder.DeleteFromDB(childFolderId, False)
        End While
        cmdChildFolders.Close()
    End Sub

#End Region

End Class
