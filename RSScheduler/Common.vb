''' <summary>
''' Shared helpers for the scheduler: output names, reads from Dorveno.config, SQL literals, folder
''' paths and sending mail.
''' </summary>
Public Class Common

  ''' <summary>
  ''' Returns the destination filename for a report (CR, Text, RTF, PDF to use with CrystalDecisions.Shared.ExportOptions)
  ''' </summary>
  ''' <param name="fileName">Destination file path and name</param>
  Public Shared Function GetDestinationFileNameForNonCrystal(ByVal scheduledJob As Global.FenreNix.ScheduleJob, ByVal fileName As String) As String

    ' Builds the output name from the job's OutputFileName option. Tokens are replaced, characters
    ' not allowed in Windows file names are removed, and the extension for the job's output type
    ' is added.
    Dim NewFileName As String = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(scheduledJob.ID, "OutputFileName")

    If NewFileName.Trim.Length = 0 Then
      ' Default pattern when OutputFileName is blank. With pattern "[JobID]_[FileName]", job 42,
      ' fileName "Sales" and a PDF job, the result is "42_Sales.pdf".
      NewFileName = "[FileName]_[Date:yyyy_MM_dd hhmmssff]"
    End If

    ' Only the first "[Date:" token is expanded. The text between "[Date:" and the next "]" is
    ' used as a .NET custom date format on the offset date. The offset 6 skips the six characters
    ' of "[Date:".
    If NewFileName.Contains("[Date:") Or NewFileName.Contains("[DATE:") Then
      Dim myString As String = NewFileName
      Dim iStart As Integer = myString.IndexOf("[Date:", StringComparison.OrdinalIgnoreCase)
      Dim sBeforeDate As String = myString.Substring(0, iStart)
      Dim sDate As String = myString.Substring(iStart + 6)
      Dim iFinish As Integer = sDate.IndexOf("]")
      Dim sFormat As String = sDate.Substring(0, iFinish)
      Dim offsetdate As DateTime = Dorveno.Scheduler.Common.GetOffsetDate(scheduledJob.ID)
      Dim FormattedDate As String = offsetdate.ToString(sFormat)
      ' Separators produced by the format become "-" or a space, so the date cannot add folder
      ' levels or drive colons.
      FormattedDate = FormattedDate.Replace("\", "-")
      FormattedDate = FormattedDate.Replace("/", "-")
      FormattedDate = FormattedDate.Replace(":", " ")
      Dim sAfterDate As String = sDate.Substring(iFinish + 1)
      NewFileName = sBeforeDate & FormattedDate & sAfterDate
    End If

    If NewFileName.Contains("[DateTime]") Then
      Dim offsetdate As DateTime = Dorveno.Scheduler.Common.GetOffsetDate(scheduledJob.ID)
      Dim FormattedDate As String = offsetdate.ToString("yyyy_MM_dd HHmmss")
      NewFileName = NewFileName.Replace("[DateTime]", FormattedDate)
    End If

    If NewFileName.Contains("[FileName]") Then
      NewFileName = NewFileName.Replace("[FileName]", fileName)
    End If

    If NewFileName.Contains("[JobID]") Then
      NewFileName = NewFileName.Replace("[JobID]", scheduledJob.ID.ToString)
    End If

    If NewFileName.Contains("[JobDescription]") Then
      NewFileName = NewFileName.Replace("[JobDescription]", scheduledJob.JobDescription)
    End If

    ' Runs after all token replacements, so it also cleans text that came from fileName and
    ' JobDescription. Slashes become "-" and the other characters are dropped.
    NewFileName = NewFileName.Replace("\", "-")
    NewFileName = NewFileName.Replace("/", "-")
    NewFileName = NewFileName.Replace(":", "")
    NewFileName = NewFileName.Replace("*", "")
    NewFileName = NewFileName.Replace("?", "")
    NewFileName = NewFileName.Replace("<", "")
    NewFileName = NewFileName.Replace(">", "")
    NewFileName = NewFileName.Replace("|", "")

    ' OutputTypeID is compared with the private ExportType values. Undefined or unknown values get
    ' no extension. Text and TabSeparated both use .txt; Word, RichText and EditableRTF use .rtf;
    ' Excel and ExcelDataXLS use .xls.
    If scheduledJob.OutputTypeID = ExportType.CrystalReport Then
      NewFileName = NewFileName + ".rpt"
    ElseIf scheduledJob.OutputTypeID = ExportType.PDF Then
      NewFileName = NewFileName + ".pdf"
    ElseIf scheduledJob.OutputTypeID = ExportType.Excel Then
      NewFileName = NewFileName + ".xls"
    ElseIf scheduledJob.OutputTypeID = ExportType.CSV Then
      NewFileName = NewFileName + ".csv"
    ElseIf scheduledJob.OutputTypeID = ExportType.Text Then
      NewFileName = NewFileName + ".txt"
    ElseIf scheduledJob.OutputTypeID = ExportType.TabSeparated Then
      NewFileName = NewFileName + ".txt"
    ElseIf scheduledJob.OutputTypeID = ExportType.Word Then
      NewFileName = NewFileName + ".rtf"
    ElseIf scheduledJob.OutputTypeID = ExportType.ExcelData Then
      NewFileName = NewFileName + ".xlsx"
    ElseIf scheduledJob.OutputTypeID = ExportType.ExcelDataXLS Then
      NewFileName = NewFileName + ".xls"
    ElseIf scheduledJob.OutputTypeID = ExportType.RichText Then
      NewFileName = NewFileName + ".rtf"
    ElseIf scheduledJob.OutputTypeID = ExportType.EditableRTF Then
      NewFileName = NewFileName + ".rtf"
    ElseIf scheduledJob.OutputTypeID = ExportType.XML Then
      NewFileName = NewFileName + ".xml"
    End If

    Return NewFileName

  End Function

  ''' <summary>
  ''' Returns a DateTime plus any schedule option offset
  ''' </summary>
  Public Shared Function GetOffsetDate(ByVal jobID As Integer) As DateTime
    ' Returns Now moved by OffsetValue units of OffsetDatePart, which must be "minute", "hour",
    ' "day", "month" or "year" in lower case. For example, "day" with "-1" gives the same time one
    ' day earlier. Any other part, or a blank or "0" value, returns Now unchanged. OffsetValue
    ' must convert with CInt.
    Dim OffsetDatePart As String = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(jobID, "OffsetDatePart")
    Dim OffsetValue As String = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(jobID, "OffsetValue")
    Dim dateValue As DateTime
    dateValue = Now
    If Not String.IsNullOrEmpty(OffsetValue) Then
      If OffsetValue <> "0" Then
        Select Case OffsetDatePart
          Case "minute"
            dateValue = dateValue.AddMinutes(CInt(OffsetValue))
          Case "hour"
            dateValue = dateValue.AddHours(CInt(OffsetValue))
          Case "day"
            dateValue = dateValue.AddDays(CInt(OffsetValue))
          Case "month"
            dateValue = dateValue.AddMonths(CInt(OffsetValue))
          Case "year"
            dateValue = dateValue.AddYears(CInt(OffsetValue))
        End Select
      End If
    End If

    Return dateValue

  End Function

  Public Shared Function RemoveRptExtension(ByVal fileName As String) As String

    ' Removes exactly four characters starting at the last dot, which fits a three-letter
    ' extension: "Sales.rpt" becomes "Sales". With no dot, the name is returned unchanged.
    Dim iIndex As Integer = fileName.LastIndexOf(".")

    If iIndex <> -1 Then
      Return fileName.Remove(iIndex, 4)
    Else
      Return fileName
    End If

  End Function

  ''' <summary>
  ''' Logs the error and makes sure to pull in any InnerException messages
  ''' </summary>
  Public Shared Sub LogExceptions(ByVal MyException As Exception, ByVal Comment As String, ByVal originator As String)
    ' The whole body is inside the Try, so a failure while logging never reaches the caller. A
    ' Nothing Comment fails at Trim and ends the logging with nothing more written.
    Try
      Dim innerMessage As String = ""
      Dim aInnerException As Exception

      Dim LOG As New RSLog

      ''// writing comment if there is any
      If Comment.Trim.Length > 0 Then
        LOG.WriteComment(Comment)
      End If

      ''// flag that error has occured
      LOG.WriteEntry(originator, "Exception", MyException.Message)

      ''// error handling for inner exceptions
      aInnerException = MyException.InnerException
      ' Goes down the whole InnerException chain, outermost first, and gathers each message and
      ' source into one comment. That comment is written before the stack trace.
      Do While aInnerException IsNot Nothing


        innerMessage = innerMessage & String.Format("{0}{0}Inner Exception: {1}{0}{0}Source: {2}", vbNewLine, aInnerException.Message, aInnerException.Source)

        aInnerException = aInnerException.InnerException

      Loop

      If innerMessage.Trim.Length > 0 Then
        LOG.WriteComment(innerMessage)
      End If

      ''write the error message
      LOG.WriteEntry(originator, "StackTrace", MyException.StackTrace)

      ''// close the log
      LOG.Close()

    Catch ex As Exception
      ''do nothing

    End Try
  End Sub

  ''' <summary>
  ''' Reads Dorveno.config from BasePath\Data on every call. Column 0 of the first table holds the
  ''' name and column 1 the value. Only "1" means on. A missing or unreadable file throws, because
  ''' nothing here catches it.
  ''' </summary>
  Public Shared Function IsTraceLogOn() As Boolean
    Dim MyDataSet As New DataSet("RSConfigDataSet")
    Dim ConfigFile As String = System.Configuration.ConfigurationManager.AppSettings("BasePath") & "\Data\Dorveno.config"
    Dim aValue As String = ""

    MyDataSet.ReadXml(ConfigFile)

    '*** Returns Advanced Trace Log Value
    For Each drow As DataRow In MyDataSet.Tables(0).Rows

      ' The first matching row wins, and the name match is case-sensitive.
      If drow(0).ToString = "SchedulerTraceLog" Then
        aValue = drow(1).ToString
        Exit For
      End If

    Next

    If aValue.Length > 0 Then
      If aValue = "1" Then
        Return True
      Else
        Return False
      End If
    Else
      Return False
    End If

  End Function

  Public Shared Function IsEncryptPasswordsOn() As Boolean
    Dim MyDataSet As New DataSet("RSConfigDataSet")
    Dim ConfigFile As String = System.Configuration.ConfigurationManager.AppSettings("BasePath") & "\Data\Dorveno.config"
    Dim aValue As String = ""
    Dim optionFound As Boolean = False

    MyDataSet.ReadXml(ConfigFile)

    For Each drow As DataRow In MyDataSet.Tables(0).Rows

      If drow(0).ToString = "EncryptPasswords" Then
        aValue = drow(1).ToString
        optionFound = True
        Exit For
      End If

    Next

    ' A missing EncryptPasswords entry counts as "0", which means off.
    If optionFound = False Then
      aValue = "0"
    End If

    If aValue.Length > 0 Then
      If aValue = "1" Then
        Return True
      Else
        Return False
      End If
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Formats a date for the database. Currently supports both Access and SQL Server.
  ''' </summary>
  ''' <param name="ValueToConvert">The date to be formatted.</param>
  ''' <param name="displaySecords">When true the seconds are added to the returned date. Optional. Default value is false.</param>
  Public Shared Function FormatDate(ByVal ValueToConvert As Date, Optional ByRef displaySecords As Boolean = False) As String
    Dim db As String = Global.FenreNix.GeneralSQL.GetDatabaseType
    Dim retValue As String = ""

    ' The format depends on the database type from GeneralSQL. Any type other than "SQLServer" or
    ' "Access" is logged and returns "".
    Select Case db
      Case "SQLServer"
        If displaySecords = True Then
          ' Rebuilt from its parts to drop milliseconds. The yyyyMMdd form is read by SQL Server
          ' the same way under any language setting.
          Dim dbDate As Date = New Date(ValueToConvert.Year, ValueToConvert.Month, ValueToConvert.Day, ValueToConvert.Hour, ValueToConvert.Minute, ValueToConvert.Second)
          retValue = "'" & dbDate.ToString("yyyyMMdd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
        Else
          ' Seconds are forced to 00 when displaySecords is False. displaySecords is ByRef but is
          ' never assigned here.
          Dim dbDate As Date = New Date(ValueToConvert.Year, ValueToConvert.Month, ValueToConvert.Day, ValueToConvert.Hour, ValueToConvert.Minute, 0)
          retValue = "'" & dbDate.ToString("yyyyMMdd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
        End If
      Case "Access"
        'Access
        If displaySecords = True Then
          ' Access date literals go between "#". The parts are not zero-padded.
          retValue = "#" & ValueToConvert.Year & "/" & ValueToConvert.Month & "/" & ValueToConvert.Day & " " & ValueToConvert.Hour & ":" & ValueToConvert.Minute & ":" & ValueToConvert.Second & _
        "#"
        Else
          retValue = "#" & ValueToConvert.Year & "/" & ValueToConvert.Month & "/" & ValueToConvert.Day & " " & ValueToConvert.Hour & ":" & ValueToConvert.Minute & ":00" & _
        "#"
        End If
      Case Else
        Dim aLog As New RSLog
        aLog.WriteComment("Unsupported Datebase")
        aLog.WriteEntry("DBColumnData.FormatDate(ValueToConvert)", "Database", retValue)
        aLog.Close()
        'Unsupported database
    End Select

    Return retValue

  End Function

  ''' <summary>
  ''' Formats a string for the SQL command object
  ''' </summary>
  ''' <param name="FormInput">The string to be formattted</param>
  Public Shared Function FormatStringForSQL(ByVal FormInput As String) As String

    Dim NewString As New System.Text.StringBuilder

    ' In VB, "= Nothing" is also true for an empty string, so "" already takes this branch and
    ' gets NULL.
    If FormInput = Nothing Then
      '*** If string value is nothing insert null into the database
      NewString.Append("NULL")
    Else
      If FormInput.Length = 0 Then
        '*** String is empty so insert null into database
        NewString.Append("NULL")
      Else
        NewString.Append("'")
        ' Doubles single quotes and wraps the text in quotes, so it's becomes 'it''s'. The result
        ' is meant to be placed straight into the SQL text.
        NewString.Append(FormInput.Replace("'", "''"))
        NewString.Append("'")
      End If

    End If

    Return NewString.ToString

  End Function

  ''' <summary>
  ''' Gets the schedule history type. Returns off when not set.
  ''' </summary>
  Public Shared Function GetScheduleHistoryType() As String

    Dim MyDataSet As New DataSet("RSConfigDataSet")
    Dim ConfigFile As String = System.Configuration.ConfigurationManager.AppSettings("BasePath") & "\Data\Dorveno.config"
    Dim aValue As String = "off"

    MyDataSet.ReadXml(ConfigFile)

    For Each drow As DataRow In MyDataSet.Tables(0).Rows

      If drow(0).ToString = "ScheduleHistoryType" Then
        aValue = drow(1).ToString
        Exit For
      End If

    Next

    ' Missing or blank gives "off". Otherwise the value is returned untrimmed.
    If aValue.Trim.Length = 0 Then aValue = "off"

    Return aValue

  End Function

  ''' <summary>
  ''' Returns the duration in days as read from the Dorveno.config file. If not found returns 30
  ''' </summary>
  Public Shared Function GetScheduleHistoryDuration() As Integer

    Dim MyDataSet As New DataSet("RSConfigDataSet")
    Dim ConfigFile As String = System.Configuration.ConfigurationManager.AppSettings("BasePath") & "\Data\Dorveno.config"
    Dim aValue As Integer = 0
    Dim optionFound As Boolean = False

    MyDataSet.ReadXml(ConfigFile)

    For Each drow As DataRow In MyDataSet.Tables(0).Rows

      If drow(0).ToString = "ScheduleHistoryDuration" Then
        ' A blank value gives 0. The fallback to 30 below applies only when the option is missing.
        ' A value that is not numeric makes CInt throw.
        If drow(1).ToString = "" Then
          aValue = 0
        Else
          aValue = CInt(drow(1).ToString)
        End If
        optionFound = True
        Exit For
      End If

    Next

    If optionFound = False Then
      aValue = 30
    Else
      If aValue.ToString.Trim.Length = 0 Then
        aValue = 30
      End If
    End If

    Return aValue

  End Function

  ''' <summary>
  ''' Returns the full path of a specific folder. Starts at the ReportRoot and builds the path. Returns just the ReportRoot value for FolderID = 0.
  ''' </summary>
  ''' <param name="folderID">The folder whose full path name you want to retrieve</param>
  Public Shared Function GetFullFolderPath(ByVal folderID As Integer) As String

    ' Walks up the Folders table through ParentID and puts each ancestor's name in front with "\".
    ' The topmost folder (ParentID null or 0) is read but not included. For a chain A > B > C,
    ' passing C's ID gives "B\C". If no row matches folderID, the result is "".
    Dim dr As IDataReader
    Dim parentID As Integer = 0
    Dim aFolder As String = ""
    Dim myPath As String = ""

    ' folderID is an Integer, so only digits are added to the query text.
    dr = Global.FenreNix.GeneralSQL.GetDataReader("SELECT ParentID, Folder FROM Folders WHERE FolderID = " & folderID)

    Do While dr.Read

      If IsDBNull(dr("ParentID")) Then
        parentID = 0
      Else
        parentID = CInt(dr("ParentID"))
      End If
      aFolder = dr("Folder").ToString

    Loop

    dr.Close()

    myPath = aFolder

    If parentID > 0 Then

      ' The walk ends only when a row has ParentID null or 0, so every chain of parents must reach
      ' such a row. If a query returns several rows, the last one read wins.
      Do While parentID > 0

        dr = Global.FenreNix.GeneralSQL.GetDataReader("SELECT ParentID, Folder FROM Folders WHERE FolderID = " & parentID)

        Do While dr.Read

          If IsDBNull(dr("ParentID")) Then
            parentID = 0
          Else
            parentID = CInt(dr("ParentID"))
          End If
          aFolder = dr("Folder").ToString

        Loop
        dr.Close()

        If parentID > 0 Then
          myPath = aFolder & "\" & myPath
        End If
      Loop

    End If

    If IsTraceLogOn() Then
      Dim aSchedulerLog As New RSLog
      aSchedulerLog.WriteComment("GetFullFolderPath: " & myPath)
      aSchedulerLog.Close()
    End If

    Return myPath

  End Function

  ''' <summary>
  ''' Reads an item in the Dorveno.config file. If the item is not found returns the default value.
  ''' </summary>
  ''' <param name="ElementToReturn">The config file item name.</param>
  ''' <param name="defaultvalue">The default value to be returned in case the item is not found.</param>
  ''' <returns>The item value or default.</returns>
  Public Shared Function ReadDorvenoConfig(ByVal ElementToReturn As String, ByVal defaultValue As String) As String

    ' Returns the value trimmed, or defaultValue when the name is missing. On any exception, such
    ' as a missing file or no table, the error is logged and "" is returned instead of
    ' defaultValue.
    Dim MyDataSet As New DataSet("RSConfigDataSet")
    Dim ConfigFile As String = System.Configuration.ConfigurationManager.AppSettings("BasePath") & "\Data\Dorveno.config"
    Dim aValue As String = ""
    Dim optionFound As Boolean = False

    Try
      MyDataSet.ReadXml(ConfigFile)

      For Each drow As DataRow In MyDataSet.Tables(0).Rows

        If drow(0).ToString = ElementToReturn Then
          aValue = drow(1).ToString
          optionFound = True
          Exit For
        End If

      Next

      If Not optionFound Then
        aValue = defaultValue
      End If
      Return aValue.Trim

    Catch ex As Exception
      Dim aLog As New RSLog
      aLog.WriteEntry("RSCommon.ReadDorvenoConfig", "Exception", ex.Message)
      aLog.WriteEntry("RSCommon.ReadDorvenoConfig", "StackTrace", ex.StackTrace)
      aLog.Close()
      Return ""
    End Try
  End Function


  ''' <summary>
  ''' If you have an ErrorEmail value in the Dorveno.config file and this job fails it will trigger an email to the provided account.
  ''' </summary>
  ''' <param name="myJob">The calling Job.</param>
  ''' <param name="jobMessage">The message to be sent to that account.</param>
  Public Shared Sub EmailFailedJobMessage(ByVal myJob As Global.FenreNix.ScheduleJob, ByVal jobMessage As String)

    ' Does nothing when ScheduleErrorEmail is blank. That includes a config file that could not be
    ' read, because ReadDorvenoConfig then returns "".
    Dim sendTo As String = Dorveno.Scheduler.Common.ReadDorvenoConfig("ScheduleErrorEmail", "")
    Dim aLog As RSLog

    If sendTo.Trim.Length = 0 Then
      Exit Sub
    End If

    Using message As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage

      ' When MailFrom is Nothing, From is left for SmtpClient to take from the application's mail
      ' settings.
      If myJob.MailFrom IsNot Nothing Then
        If myJob.MailFrom.Trim.Length > 0 Then
          ' From value was entered
          message.From = New System.Net.Mail.MailAddress(myJob.MailFrom)
        Else
          ' From value was not entered use product name as alias and info@productname.com as email
          Dim selectString As String = "SELECT ProductName FROM ReportConstants"
          Dim sProductName As String = String.Empty
          Dim sFromAddress As String = String.Empty

          Using aConnection As OleDb.OleDbConnection = New OleDb.OleDbConnection(System.Configuration.ConfigurationManager.AppSettings("ConnectString"))

            Dim aCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand(selectString, aConnection)
            aCommand.CommandType = CommandType.Text
            aConnection.Open()

            ' A DBNull ProductName becomes "", which falls back to the default name below.
            sProductName = aCommand.ExecuteScalar.ToString

          End Using

          If String.IsNullOrEmpty(sProductName) Then
            sProductName = "Dorveno"
          End If

          ' The product name is used as the mail domain. MailAddress throws FormatException if
          ' this makes an invalid address, for example one containing a space.
          sFromAddress = "info@" + sProductName + ".com"
          message.From = New System.Net.Mail.MailAddress(sFromAddress)
        End If
      End If

      message.Subject = " Failed Run for " & myJob.JobDescription & " (ID: " & myJob.ID & ")"

      message.Body = "Job " & myJob.JobDescription & " has failed for the following reason:<br /><br />" & jobMessage
      message.IsBodyHtml = True
      ' Encoding.Default on .NET Framework is the system ANSI code page.
      message.BodyEncoding = System.Text.Encoding.Default

      ' A SmtpClient made without arguments takes its host, port and credentials from the
      ' application configuration.
      Using client As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient

        'remove unwanted email addresses (from email _template)
        message.To.Clear()

        ' MailAddressCollection.Add accepts a comma-separated list, so ScheduleErrorEmail may hold
        ' several addresses.
        message.To.Add(sendTo)

        ' Send failures are logged and not rethrown, so the caller never sees them.
        Try
          client.Send(message)
        Catch ex As Exception
          aLog = New RSLog
          aLog.WriteComment("Unable to send email for Job - " & myJob.JobDescription & " (ID: " & myJob.ID & ")")
          aLog.WriteEntry("Email Report", "Exception", ex.Message)
          If ex.InnerException IsNot Nothing Then aLog.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
          aLog.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
          aLog.Close()
        End Try

      End Using

    End Using

  End Sub

  ''' <summary>
  ''' Replaces Tokens in the Email Subject Line
  ''' </summary>
  ''' <returns>The updated Subject Line value</returns>
  Private Shared Function UpdateSubjectLine(ByVal MyJob As Global.FenreNix.ScheduleJob, Optional ByVal oCrystalReport As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing, Optional ByVal AlertSectionValue As String = "") As String

    ' Same date, file and job tokens as the file name, but dates use Now, not GetOffsetDate. Also
    ' handles [ParameterN] and [AlertSelectionValue].
    Dim SubjectLine As String = MyJob.MailSubject

    If SubjectLine.Contains("[Date:") Or SubjectLine.Contains("[DATE:") Then
      Dim myString As String = SubjectLine
      Dim iStart As Integer = myString.IndexOf("[Date:", StringComparison.OrdinalIgnoreCase)

      Dim sBeforeDate As String = myString.Substring(0, iStart)
      Dim sDate As String = myString.Substring(iStart + 6)
      Dim iFinish As Integer = sDate.IndexOf("]")

      Dim sFormat As String = sDate.Substring(0, iFinish)
      Dim FormattedDate As String = Now.ToString(sFormat)

      FormattedDate = FormattedDate.Replace("\", "-")
      FormattedDate = FormattedDate.Replace("/", "-")
      FormattedDate = FormattedDate.Replace(":", " ")

      Dim sAfterDate As String = sDate.Substring(iFinish + 1)

      SubjectLine = sBeforeDate & FormattedDate & sAfterDate
    End If

    If SubjectLine.Contains("[DateTime]") Then
      Dim FormattedDate As String = Now.ToString("yyyy_MM_dd hhmmss")
      SubjectLine = SubjectLine.Replace("[DateTime]", FormattedDate)
    End If

    If SubjectLine.Contains("[FileName]") Then

      Dim fName As String = MyJob.Report.FileName

      ' [FileName] is the report's FileName with four characters removed from its last dot, as in
      ' RemoveRptExtension.
      Dim extLocation As Integer = MyJob.Report.FileName.LastIndexOf(".")

      If extLocation <> -1 Then
        fName = MyJob.Report.FileName.Remove(extLocation, 4)
      End If

      SubjectLine = SubjectLine.Replace("[FileName]", fName)

    End If

    If SubjectLine.Contains("[JobID]") Then
      SubjectLine = SubjectLine.Replace("[JobID]", MyJob.ID.ToString)
    End If

    If SubjectLine.Contains("[JobDescription]") Then
      SubjectLine = SubjectLine.Replace("[JobDescription]", MyJob.JobDescription)
    End If

    ' [ParameterN] counts from 1 over oCrystalReport's ParameterFields in order, linked ones
    ' included. oCrystalReport must be supplied whenever the subject contains "[Parameter".
    If SubjectLine.Contains("[Parameter") Then 'Note that Alerts will never support static Parameter Values so this will not be a problem

      Dim paramValue As String = ""
      Dim ParamCollection As New ParameterCollection
      ParamCollection.GetFromDB(MyJob.ID)
      Dim iCount As Integer = 1

      For Each aParameter As CrystalDecisions.CrystalReports.Engine.ParameterFieldDefinition In oCrystalReport.DataDefinition.ParameterFields

        Dim bCurrentParameter As Boolean = True
        Dim TokenVariable As String = "[Parameter" & iCount & "]"
        paramValue = ""

        If SubjectLine.Contains(TokenVariable) Then

          ' Subreport parameters linked to the main report are skipped, so their tokens stay as
          ' they are.
          If aParameter.ReportName <> "" Then
            If aParameter.IsLinked = True Then
              bCurrentParameter = False
            End If
          End If

          If bCurrentParameter = True Then
            If aParameter.HasCurrentValue Then
              Select Case aParameter.DiscreteOrRangeKind
                Case CrystalDecisions.Shared.DiscreteOrRangeKind.DiscreteValue
                  ' Discrete values are joined with commas: values 5 and 7 give "5,7,". Range
                  ' parameters add nothing.
                  For Each ParameterValue As CrystalDecisions.Shared.ParameterDiscreteValue In aParameter.CurrentValues
                    paramValue = paramValue & ParameterValue.Value.ToString & ","
                  Next
                Case CrystalDecisions.Shared.DiscreteOrRangeKind.RangeValue

              End Select
              ' Drops the trailing comma: "5,7," becomes "5,7".
              If paramValue.Contains(",") Then paramValue = paramValue.Remove(paramValue.LastIndexOf(","))
              SubjectLine = SubjectLine.Replace(TokenVariable, paramValue)
            End If
          End If
        End If
        iCount += 1
      Next
    End If

    ''Alerts may come with [AlertSelectionValue] embedded - in which case we must replace it with the value from the alert.
    If SubjectLine.Contains("[AlertSelectionValue]") AndAlso MyJob.IsAlertReport = True Then
      SubjectLine = SubjectLine.Replace("[AlertSelectionValue]", AlertSectionValue)
    End If

    Return SubjectLine

  End Function

  ''' <summary>
  ''' Sends an email with a report attachment.
  ''' </summary>
  ''' <param name="MyJob">The job that contains the report to be sent.</param>
  ''' <param name="AttachmentFile">The file path and name for the report to be attached.</param>
  ''' <param name="UserIDFromRole">The UserID value when sending to Role. Default = 0 and only used when sending to a role - each user..</param>
  ''' <param name="oCrystalReport">When necessary - the Crystal Report in case there are parameter replacements in the Subject Line.</param>
  ''' <param name="AlertSelectionValue">Optional value of the alert link.</param>
  Public Shared Sub EmailReport(ByVal MyJob As Global.FenreNix.ScheduleJob, ByVal AttachmentFile As String, Optional ByVal UserIDFromRole As Integer = 0, Optional ByVal oCrystalReport As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing, Optional ByVal AlertSelectionValue As String = "") ' UserIDFromRole used when sending to Role each User

    ' Builds the body from MailBody plus the optional edit and run texts, and attaches the file
    ' when it exists. It then sends either one message per recipient or one message to all.
    Using message As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage

      ' A missing or blank MailFrom leaves From for SmtpClient to take from the mail settings.
      If MyJob.MailFrom IsNot Nothing AndAlso MyJob.MailFrom.Trim.Length > 0 Then
        message.From = New System.Net.Mail.MailAddress(MyJob.MailFrom)
      End If

      Dim updateSubject As String = UpdateSubjectLine(MyJob, oCrystalReport, AlertSelectionValue)

      message.Subject = updateSubject

      If IsTraceLogOn() Then
        Dim aLog As New RSLog
        aLog.WriteComment("Subject Line: " & updateSubject)
        aLog.Close()
      End If

      Dim eBody As String = MyJob.MailBody

      If Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "EditSchedule").ToLower = "true" Then
        If Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "EditSchedule") <> "" Then
          Dim editval As String = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "EditScheduleText")
          eBody = eBody & "<br /><br />" & editval
        End If
      End If

      If Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "RunReport").ToLower = "true" Then
        If Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "RunReport") <> "" Then
          Dim runval As String = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "RunReportText")
          eBody = eBody & "<br /><br />" & runval
        End If
      End If

      ' The unsubscribe text is kept apart from eBody and added per recipient, so "<EmailAddress>"
      ' can be replaced with that recipient's address.
      Dim unsubval As String = ""
      If Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "UnsubscribeFlag").ToLower = "true" Then
        If Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "UnsubscribeFlag") <> "" Then
          unsubval = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "UnsubscribeText")
        End If
      End If

      message.Body = eBody
      message.IsBodyHtml = True
      message.BodyEncoding = System.Text.Encoding.Default

      'Only Attach the report if it was actually saved to disk(otherwise enough to deliver text in body.)
      Dim ScheduledFile As IO.FileInfo
      ScheduledFile = New IO.FileInfo(AttachmentFile)
      ' If the file is missing, the mail is sent with the body only.
      If ScheduledFile.Exists Then
        Dim attachedFile As New System.Net.Mail.Attachment(ScheduledFile.FullName)

        ''// add file to the attachment if it exists
        message.Attachments.Add(attachedFile)
      End If

      Using client As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient

        ' The config file value is the default, and a missing entry means one at a time. The job
        ' option EmailOneAtATime overrides it only when it is exactly "yes" or "no"; any other
        ' value keeps the config setting.
        Dim sendOneAtATime As Boolean = IsSendEmailOneAtATimeOn()

        Select Case Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "EmailOneAtATime")
          Case "yes"
            sendOneAtATime = True
          Case "no"
            sendOneAtATime = False
        End Select

        If sendOneAtATime Then

          If MyJob.UseRoleForEmail Then

            ' Reads only the user whose ID is UserIDFromRole, so one call reaches one user. With
            ' 0, or an ID that matches no row, nothing is sent from this branch.
            If MyJob.UseEachUserInRole Then
              Dim sValue As String = ""
              Dim sName As String = ""

              Dim dr As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader("SELECT Users.Email, Users.[User] FROM Users WHERE Users.UserID = " & UserIDFromRole)

              Do While dr.Read()

                If Not IsDBNull(dr("Email")) Then
                  sValue = dr("Email").ToString
                Else
                  sValue = ""
                End If

                If Not IsDBNull(dr("User")) Then
                  sName = dr("User").ToString
                Else
                  sName = ""
                End If

                If sValue.Trim.Length > 0 Then

                  ''// write log entry
                  If IsTraceLogOn() Then
                    Dim aLog As New RSLog
                    aLog.WriteEntry("Email Report 1", "EmailTo", sValue.Trim)
                    aLog.Close()
                  End If


                  Try

                    ' The message object is reused for every recipient. Its body is rebuilt from
                    ' eBody each time, so unsubscribe texts don't pile up. When there is no
                    ' unsubscribe text, the body stays eBody.
                    If unsubval.Trim.Length > 0 Then
                      Dim tBody As String = ""
                      Dim eBodytemp As String = eBody
                      'If there is a Unsubscribe, add it in here and create a temp e-mail msg body
                      tBody = unsubval.Replace("<EmailAddress>", sValue.Trim)
                      eBodytemp = eBodytemp & "<br /><br />" & tBody
                      message.Body = eBodytemp
                    End If
                    ' Built from updateSubject, not from the current subject, so " for <name>" is
                    ' added only once per send.
                    message.Subject = updateSubject & " for " & sName

                    '*** Remove unwanted email addresses
                    message.To.Clear()
                    message.To.Add(sValue.Trim)

                    ''// send e-mail
                    client.Send(message)

                    ' Log the email send in scheduleLog
                    Global.FenreNix.ScheduleLog.InsertScheduleLog(MyJob.ID, MyJob.HistoryID, "Running", "Email sent to " & sValue)

                  Catch ex As Exception
                    Dim aLog As New RSLog
                    aLog.WriteComment("Unable to send email for Job - " & MyJob.JobDescription & " (ID: " & MyJob.ID & ")")
                    aLog.WriteEntry("Email Report", "Email Address", sValue.Trim)
                    aLog.WriteEntry("Email Report", "Exception", ex.Message)
                    If ex.InnerException IsNot Nothing Then aLog.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
                    aLog.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
                    aLog.Close()
                  End Try
                End If

              Loop
              dr.Close()

            Else 'MyJob.UseEachUserInRole

              Dim sValue As String = ""

              ''// get the mail to
              Dim emailValue As String = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(MyJob.ID, "EmailRole")
              ' A non-numeric EmailRole gives role 0. In one-at-a-time mode the role comes from
              ' this option; in group mode it comes from MyJob.RoleID.
              Dim emailRoleID As Integer = 0
              Integer.TryParse(emailValue, emailRoleID)

              Dim dr As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader("SELECT Users.Email FROM Users INNER JOIN UserRoles ON Users.UserID = UserRoles.UserID WHERE UserRoles.RoleID = " & emailRoleID)

              Do While dr.Read()

                If Not IsDBNull(dr("Email")) Then
                  sValue = dr("Email").ToString
                Else
                  sValue = ""
                End If

                If sValue.Trim.Length > 0 Then

                  ''// write log entry
                  If IsTraceLogOn() Then
                    Dim aLog As New RSLog
                    aLog.WriteEntry("Email Report 2", "EmailTo", sValue.Trim)
                    aLog.Close()
                  End If

                  Try
                    If unsubval.Trim.Length > 0 Then
                      Dim tBody As String = ""
                      Dim eBodytemp As String = eBody
                      'If there is a Unsubscribe, add it in here and create a temp e-mail msg body
                      tBody = unsubval.Replace("<EmailAddress>", sValue.Trim)
                      eBodytemp = eBodytemp & "<br /><br />" & tBody
                      message.Body = eBodytemp
                    End If
                    '*** Remove unwanted email addresses
                    message.To.Clear()
                    message.To.Add(sValue.Trim)

                    ''// send e-mail
                    ' Rewind the attachments: an earlier send read them to their end
                    For Each a As System.Net.Mail.Attachment In message.Attachments
                      a.ContentStream.Position = 0
                    Next
                    client.Send(message)

                    ' Log the email send in scheduleLog
                    Global.FenreNix.ScheduleLog.InsertScheduleLog(MyJob.ID, MyJob.HistoryID, "Running", "Email sent to " & sValue)

                  Catch ex As Exception
                    Dim aLog As New RSLog
                    aLog.WriteComment("Unable to send email for Job - " & MyJob.JobDescription & " (ID: " & MyJob.ID & ")")
                    aLog.WriteEntry("Email Report", "Email Address", sValue.Trim)
                    aLog.WriteEntry("Email Report", "Exception", ex.Message)
                    If ex.InnerException IsNot Nothing Then aLog.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
                    aLog.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
                    aLog.Close()
                  End Try
                End If
              Loop
              dr.Close()
            End If

          End If

          ' In one-at-a-time mode, the SendMailTo addresses are also mailed separately, after any
          ' role recipients.
          Dim addresses As String() = Nothing

          If String.IsNullOrWhiteSpace(MyJob.SendMailTo) = False Then
            addresses = MyJob.SendMailTo.Split(CChar(";"))
          End If
          If addresses IsNot Nothing Then
            For Each SendTo As String In addresses
              ' Skips entries with one or fewer non-space characters, such as those left by a
              ' trailing ';'.
              If SendTo.Trim.Length > 1 Then

                ''// write log entry
                If IsTraceLogOn() Then
                  Dim aLog As New RSLog
                  aLog.WriteEntry("Email Report 3", "EmailTo", SendTo)
                  aLog.Close()
                End If

                Try
                  If unsubval.Trim.Length > 0 Then
                    Dim tBody As String = ""
                    Dim eBodytemp As String = eBody
                    'If there is a Unsubscribe, add it in here and create a temp e-mail msg body
                    tBody = unsubval.Replace("<EmailAddress>", SendTo)
                    eBodytemp = eBodytemp & "<br /><br />" & tBody
                    message.Body = eBodytemp
                  End If
                  '*** Remove unwanted email addresses
                  message.To.Clear()
                  message.To.Add(SendTo)

                  ''// send e-mail
                  ' Rewind the attachments: an earlier send read them to their end
                  For Each a As System.Net.Mail.Attachment In message.Attachments
                    a.ContentStream.Position = 0
                  Next
                  client.Send(message)

                  ' Log the email send in scheduleLog
                  Global.FenreNix.ScheduleLog.InsertScheduleLog(MyJob.ID, MyJob.HistoryID, "Running", "Email sent to " & SendTo)

                Catch ex As Exception
                  Dim aLog As New RSLog
                  aLog.WriteComment("Unable to send email for Job - " & MyJob.JobDescription & " (ID: " & MyJob.ID & ")")
                  aLog.WriteEntry("Email Report", "Email Address", SendTo)
                  aLog.WriteEntry("Email Report", "Exception", ex.Message)
                  If ex.InnerException IsNot Nothing Then aLog.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
                  aLog.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
                  aLog.Close()
                End Try
              End If
            Next
          End If
        Else ' Send as one group

          Dim sendTOs As String = ""

          If String.IsNullOrWhiteSpace(MyJob.SendMailTo) = False Then
            ' MailAddressCollection.Add splits on commas, so the ';' separators are turned into
            ' ',' to send to the whole list.
            sendTOs = MyJob.SendMailTo.Replace(";", ",")
          End If

          If MyJob.UseRoleForEmail Then

            If MyJob.UseEachUserInRole Then
              Dim sValue As String = ""
              Dim sName As String = ""

              Dim dr As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader("SELECT Users.Email, Users.[User] FROM Users WHERE Users.UserID = " & UserIDFromRole)

              Do While dr.Read()

                If Not IsDBNull(dr("Email")) Then
                  sValue = dr("Email").ToString
                Else
                  sValue = ""
                End If

                If Not IsDBNull(dr("User")) Then
                  sName = dr("User").ToString
                Else
                  sName = ""
                End If

                If sValue.Trim.Length > 0 Then

                  ''// write log entry
                  If IsTraceLogOn() Then
                    Dim aLog As New RSLog
                    aLog.WriteEntry("Email Report 4", "EmailTo", sValue.Trim)
                    aLog.Close()
                  End If

                  If unsubval.Trim.Length > 0 Then
                    Dim tBody As String = ""
                    Dim eBodytemp As String = eBody
                    'If there is a Unsubscribe, add it in here and create a temp e-mail msg body
                    tBody = unsubval.Replace("<EmailAddress>", sValue.Trim)
                    eBodytemp = eBodytemp & "<br /><br />" & tBody
                    message.Body = eBodytemp
                  End If

                  If sendTOs.Trim.Length > 0 Then
                    sendTOs = sendTOs & "," & sValue.Trim
                  Else
                    sendTOs = sValue.Trim
                  End If
                  message.Subject = updateSubject & " for " & sName
                End If

              Loop
              dr.Close()

            Else 'MyJob.UseEachUserInRole

              Dim sValue As String = ""
              Dim dr As IDataReader
              dr = Global.FenreNix.GeneralSQL.GetDataReader("SELECT Users.Email FROM Users INNER JOIN UserRoles ON Users.UserID = UserRoles.UserID WHERE UserRoles.RoleID = " & MyJob.RoleID)
              ' When mailing the whole role, no unsubscribe text is appended, because one message
              ' body goes to every address.

              Do While dr.Read()

                If Not IsDBNull(dr("Email")) Then
                  sValue = dr("Email").ToString
                Else
                  sValue = ""
                End If

                If sValue.Trim.Length > 0 Then

                  ''// write log entry
                  If IsTraceLogOn() Then
                    Dim aLog As New RSLog
                    aLog.WriteEntry("Email Report 5", "EmailTo", sValue.Trim)
                    aLog.Close()
                  End If

                  If sendTOs.Trim.Length > 0 Then
                    sendTOs = sendTOs & "," & sValue.Trim
                  Else
                    sendTOs = sValue.Trim
                  End If
                End If
              Loop
              dr.Close()
            End If
          End If

          ''// set the email sendto to the mailto property
          message.To.Clear()

          Try
            message.To.Add(sendTOs)
            ' One send covers every recipient. If it fails, the error goes to RSLog and no
            ' ScheduleLog entry is written.
            client.Send(message)
            ' Log the email send in scheduleLog
            Global.FenreNix.ScheduleLog.InsertScheduleLog(MyJob.ID, MyJob.HistoryID, "Running", "Email sent to " & sendTOs)

          Catch ex As Exception
            Dim aLog As New RSLog
            aLog.WriteComment("Unable to send email for Job - " & MyJob.JobDescription & " (ID: " & MyJob.ID & ")")
            aLog.WriteEntry("Email Report", "Exception", ex.Message)
            If ex.InnerException IsNot Nothing Then aLog.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
            aLog.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
            aLog.Close()
          End Try
        End If

        ''// clean up the smtp client
        client.Dispose()

      End Using

    End Using 'System.Net.Mail.MailMessage

  End Sub

  Public Shared Function IsSendEmailOneAtATimeOn() As Boolean
    Dim MyDataSet As New DataSet("RSConfigDataSet")
    Dim ConfigFile As String = System.Configuration.ConfigurationManager.AppSettings("BasePath") & "\Data\Dorveno.config"
    Dim aValue As String = ""
    Dim optionFound As Boolean = False

    MyDataSet.ReadXml(ConfigFile)

    For Each drow As DataRow In MyDataSet.Tables(0).Rows

      ' The name match is case-sensitive. A missing entry means on; any present value other than
      ' "1" means sending as one group.
      If drow(0).ToString = "eMailOneAtATime" Then
        aValue = drow(1).ToString
        optionFound = True
        Exit For
      End If

    Next

    If optionFound = False Then
      aValue = "1"
    End If

    If aValue.Length > 0 Then
      If aValue = "1" Then
        Return True
      Else
        Return False
      End If
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Returns True if the Job Is Already Running through a ScheduleHistory Check or records found in the ReportScheduleQueue Table.
  ''' </summary>
  ''' <param name="jobID">Id of the Job to check.</param>
  Public Shared Function IsJobRunningOrDuplicate(ByVal jobID As Integer) As Boolean
    ' Returns True if any running history for the job is not a queued OnDemand entry. The loop
    ' does not stop at the first match, so every such history is logged when tracing is on.
    Dim duplicateFound As Boolean = False
    Dim aHistoryList As List(Of Global.FenreNix.ScheduleHistory)

    aHistoryList = Global.FenreNix.ScheduleHistory.GetRunningJobsByJobID(jobID)

    For Each MyHistory As Global.FenreNix.ScheduleHistory In aHistoryList

      ' Check for a queued OnDemand job and if so ignore
      If Global.FenreNix.ScheduleLog.CheckForQueuedOnDemandJob(MyHistory.HistoryID) = False Then

        '*** This log only gets called if the job is already executing
        If Dorveno.Scheduler.Common.IsTraceLogOn Then
          Dim aLog As New RSLog
          aLog.WriteComment("Duplicate running job found for JobID: " & jobID & " HistoryID: " & MyHistory.HistoryID)
          aLog.Close()
        End If

        duplicateFound = True

      End If
    Next

    Return duplicateFound

  End Function

  ''' <summary>
  ''' Replaces Tokens found in an FTP file name string.
  ''' </summary>
  ''' <param name="FTPFileName">The current file name string containing tokens.</param>
  ''' <param name="MyJob">The Job whose report is being used for the file name replacements.</param>
  ''' <returns>FTPFileName: The new file name value with updated tokens.</returns>
  Public Shared Function ParseTokensForFTPFileName(ByVal FTPFileName As String, ByVal MyJob As Global.FenreNix.ScheduleJob) As String

    ' Same date, file and job tokens as the subject, using Now with no offset. Unlike the output
    ' file name, it removes no characters and adds no extension.
    If FTPFileName.Contains("[Date:") Or FTPFileName.Contains("[DATE:") Then
      Dim myString As String = FTPFileName
      Dim iStart As Integer = myString.IndexOf("[Date:", StringComparison.OrdinalIgnoreCase)
      Dim sBeforeDate As String = myString.Substring(0, iStart)
      Dim sDate As String = myString.Substring(iStart + 6)
      Dim iFinish As Integer = sDate.IndexOf("]")

      Dim sFormat As String = sDate.Substring(0, iFinish)
      Dim FormattedDate As String = Now.ToString(sFormat)

      FormattedDate = FormattedDate.Replace("\", "-")
      FormattedDate = FormattedDate.Replace("/", "-")
      FormattedDate = FormattedDate.Replace(":", " ")

      Dim sAfterDate As String = sDate.Substring(iFinish + 1)

      FTPFileName = sBeforeDate & FormattedDate & sAfterDate
    End If

    If FTPFileName.Contains("[DateTime]") Then
      Dim FormattedDate As String = Now.ToString("yyyy_MM_dd HHmmss")
      FTPFileName = FTPFileName.Replace("[DateTime]", FormattedDate)
    End If

    If FTPFileName.Contains("[FileName]") Then
      Dim fName As String = MyJob.Report.FileName
      Dim extLocation As Integer = MyJob.Report.FileName.LastIndexOf(".")
      If extLocation <> -1 Then
        fName = MyJob.Report.FileName.Remove(extLocation, 4)
      End If
      FTPFileName = FTPFileName.Replace("[FileName]", fName)
    End If

    If FTPFileName.Contains("[JobID]") Then
      FTPFileName = FTPFileName.Replace("[JobID]", MyJob.ID.ToString)
    End If

    If FTPFileName.Contains("[JobDescription]") Then
      FTPFileName = FTPFileName.Replace("[JobDescription]", MyJob.JobDescription)
    End If

    Return FTPFileName

  End Function

  ''' <summary>
  ''' These values must match the OutputTypeID stored on the job. The enum is private, so it is only
  ''' used in this class.
  ''' </summary>
  Private Enum ExportType
    Undefined = 0
    CrystalReport = 1
    PDF = 2
    Excel = 3
    CSV = 4
    Text = 5
    Word = 6
    TabSeparated = 7
    RichText = 8
    ExcelData = 9
    EditableRTF = 10
    XML = 11
    ExcelDataXLS = 12
  End Enum

End Class
