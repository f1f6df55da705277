' Shared helpers for the web pages: they write exception logs, read the signed-on user from the
' session, check document rights, and deliver a Crystal report after it has run. CheckSendTo reads
' the document's options. When file delivery is on, it builds a name with GetoutputFileName,
' exports to a local scheduled-output folder, copies the file to the target folder and deletes the
' local copy. When e-mail delivery is on, it exports again under a timestamped name, mails the
' file as an attachment and deletes it. Each successful delivery sets a per-viewer session flag,
' and failures in either step go to LogException instead of being thrown.
Imports System.Web
Imports System.Web.UI
Imports CrystalDecisions.CrystalReports.Engine

Imports System.Configuration
Imports System.IO
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports CrystalDecisions.Shared

Namespace DorvenoWeb
Public Class CommonWeb

    ''' <summary>
    ''' Member order lines up with the numeric output type codes used below (1 = CrystalReport ...
    ''' 10 = EditableRTF). The selects below compare those codes with these members.
    ''' </summary>
    Private Enum ExportType
        ''' <summary>
        ''' Code 0 has no case in the selects, so a stored output type of 0, or one above 10,
        ''' exports nothing and gets no file extension.
        ''' </summary>
        Undefined
        CrystalReport
        PDF
        Excel
        CSV
        Text
        Word
        TabSeparated
        RichText
        ExcelData
        EditableRTF
    End Enum

    Public Shared Sub LogException(ByVal exc As Exception, ByVal source As String)
        ' Everything sits in one Try whose Catch discards the error, so a failure to log never
        ' reaches the caller.
        Try
            Dim logFile As String = ""
            Dim productName As String = FenreNix.ReportConstant.GetReportConstantProductName()

            Dim currUser As FenreNix.User = TryCast(HttpContext.Current.Session("RSUser"), FenreNix.User)
            If Not currUser Is Nothing Then
                ' The name is the product name, "Log_" and the login; for example, product name X
                ' and login u1 give "XLog_u1.txt".
                logFile = productName + "Log_" + currUser.UserLogin + ".txt"
            Else
                logFile = productName + "Log_unknown.txt"
            End If
            Dim path As String = "Data/" + logFile
            ' Server.MapPath resolves the relative "Data/" path against the current request, so
            ' this needs a live HttpContext.
            path = HttpContext.Current.Server.MapPath(path)

            ' The second argument True opens the file in append mode: each call adds a block at
            ' the end, and the first call creates the file.
            Dim writer As New StreamWriter(path, True)
            writer.WriteLine("**** " + Date.Now + " ****")
            ' Only the first level of inner exception is written; deeper ones are not walked.
            If Not exc.InnerException Is Nothing Then
                writer.Write("Inner Exception Type: ")
                writer.WriteLine(exc.InnerException.GetType().ToString())
                writer.Write("Inner Exception: ")
                writer.WriteLine(exc.InnerException.Message)
                writer.Write("Inner Source: ")
                writer.WriteLine(exc.InnerException.Source)
                If Not exc.InnerException.StackTrace Is Nothing Then
                    writer.WriteLine("Inner Stack Trace: ")
                    writer.WriteLine(exc.InnerException.StackTrace)
                End If
            End If
            writer.Write("Exception Type: ")
            writer.WriteLine(exc.GetType().ToString())
            writer.WriteLine("Exception: " + exc.Message)
            ' The caller's source label is written here, not exc.Source.
            writer.WriteLine("Source: " + source)
            If Not exc.StackTrace Is Nothing Then
                writer.WriteLine("Stack Trace: ")
                writer.WriteLine(exc.StackTrace)
            End If
            writer.WriteLine()

            writer.Close()
        Catch ex As Exception
            'don't want the logging to fail
        End Try

    End Sub

    Public Shared Sub NotifySystemOps(ByVal exc As Exception)

    End Sub

    ''' <summary>
    ''' Returns the user stored under "RSUser", or Nothing if that object is not a User. When the
    ''' key is empty it redirects to Signon.aspx with endResponse True, which ends the request, so
    ''' the new empty User is not handed back in that case.
    ''' </summary>
    Public Shared Function GetUserFromSession() As FenreNix.User
        Dim currUser As New FenreNix.User()
        If Not HttpContext.Current.Session("RSUser") Is Nothing Then
            currUser = TryCast(HttpContext.Current.Session("RSUser"), FenreNix.User)
        Else
            HttpContext.Current.Response.Redirect("Signon.aspx", True)
        End If
        Return currUser
    End Function

    ''' <summary>
    ''' Whether the user may open the document: a right to run it, to its folder or to the document
    ''' itself. Super users are checked by the callers.
    ''' </summary>
    Public Shared Function MayRunDocument(ByVal userID As Integer, ByVal docID As Integer) As Boolean
        ' OrElse stops at the first right found, so the folder check, which loads the document to
        ' get its folder, runs only when the run-permission check fails.
        Return FenreNix.Document.HasPermissionsToRunDocument(docID, userID) _
            OrElse FenreNix.UserFolderSecurity.IsUserAuthorizedToFolder(FenreNix.Document.GetDocumentByID(docID).FolderID, userID) _
            OrElse FenreNix.UserDocumentSecurity.IsUserAuthorizedToDocument(docID, userID)
    End Function

    ''' <summary>
    ''' docID selects the document options, and viewerNumber picks which session flag is set. A
    ''' fileLocationID above zero replaces the option's folder with an export folder, and a
    ''' non-blank extFileName replaces the option's file name.
    ''' </summary>
    Public Shared Sub CheckSendTo(ByVal crystalReport As ReportDocument, ByVal docID As Integer, ByVal viewerNumber As Integer, Optional fileLocationID As Integer = 0, Optional extFileName As String = "")

        ' changed is True when the report has no parameters or when any parameter has current
        ' values. A report whose parameters are all still unset is not saved to file.
        Dim changed As Boolean = False
        Try
            If Not crystalReport Is Nothing AndAlso Not crystalReport.ParameterFields Is Nothing Then
                If crystalReport.ParameterFields.Count = 0 Then
                    changed = True
                Else
                    For Each parameterfield As ParameterField In crystalReport.ParameterFields
                        If parameterfield.CurrentValues.Count > 0 Then
                            changed = True
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            LogException(ex, "CommonWeb.CheckSendTo")
            ' A failure while inspecting parameters leaves changed False, which blocks only the
            ' file step; the e-mail step below does not look at changed.
            changed = False
        End Try

        If Not crystalReport Is Nothing Then

            Try
                Dim optionValue As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(docID, "SendToFileEnabled")
                ' The option must be non-empty and convert to True. Text that CType cannot read as
                ' Boolean throws and is logged by the Catch, skipping the file step.
                If (changed AndAlso optionValue.Length > 0 AndAlso CType(optionValue, Boolean)) Then

                    Dim fileName As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(docID, "SendToFile")
                    Dim outType As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(docID, "SendToFileOutputType")

                    ' Splits the stored path at the last backslash; "D:\Out\Sales [Date].pdf"
                    ' gives folder "D:\Out\" and name "Sales [Date].pdf". A path with no backslash
                    ' gives an empty folder and keeps the whole name.
                    Dim folderPath As String = fileName.Substring(0, fileName.LastIndexOf("\") + 1)
                    Dim outputFileName As String = fileName.Substring(fileName.LastIndexOf("\") + 1)

                    Dim manualFolderPath As String = ""


                    If (fileLocationID > 0) Then
                        Dim ddFileLocation As FenreNix.ExportFolder = New FenreNix.ExportFolder()
                        manualFolderPath = FenreNix.ExportFolder.GetExportFolderByID(fileLocationID).FolderPath
                        ' The trailing backslash is needed because folder and file name are joined
                        ' by plain concatenation below.
                        If (Not manualFolderPath.EndsWith("\")) Then
                            manualFolderPath += "\"
                        End If
                    End If
                    'If manual folder path is used, then clear out folder path.
                    If manualFolderPath.Trim.Length > 0 Then
                        folderPath = manualFolderPath
                    End If

                    'If a manual file name was used, then clear out output file name to use the extFileName
                    If extFileName.Trim.Length > 0 Then
                        outputFileName = extFileName
                    End If


                    ' Strips the extension at the last dot, since GetoutputFileName adds its own
                    ' from outType. "Sales [Date].pdf" with outType 2 becomes "Sales ", then a
                    ' yyyy_MM_dd date, then ".pdf".
                    Dim outputFileNameOverride As String = outputFileName.Substring(0, outputFileName.LastIndexOf("."))
                    outputFileName = GetoutputFileName(outputFileNameOverride, CInt(outType), docID, crystalReport)

                    fileName = folderPath + outputFileName

                    If My.Computer.FileSystem.FileExists(fileName) Then
                        Dim nameOption As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(docID, "FileNameOptions")
                        ' "Overwrite" needs no action here because File.Copy below overwrites; the
                        ' same holds for any value other than "Append".
                        If nameOption = "Overwrite" Then

                        ElseIf nameOption = "Append" Then
                            'Add an indexer to the filename.
                            Dim indexer As Integer = 0
                            Dim formatCode As String = fileName.Substring(fileName.LastIndexOf(".") + 1)
                            While My.Computer.FileSystem.FileExists(fileName)
                                ' The name is rebuilt from the unnumbered name on each pass, so
                                ' suffixes replace rather than stack (Sales2, not Sales12).
                                Dim outputFileNameAppend As String = outputFileName.Substring(0, outputFileName.LastIndexOf("."))
                                indexer = indexer + 1
                                outputFileNameAppend = outputFileNameAppend + indexer.ToString
                                fileName = folderPath + outputFileNameAppend + "." + formatCode
                            End While
                        End If
                    End If

                    ' The export is written under the unnumbered name in
                    ' BasePath\Data\ScheduledOutput; the numbered name is used only for the copy.
                    Dim reportOutputLocal As String = ConfigurationManager.AppSettings("BasePath") + "\Data\ScheduledOutput\" + outputFileName

                    ' Codes are matched against ExportType members; a code with no case exports
                    ' nothing.
                    Select Case CInt(outType)
                        Case ExportType.CrystalReport
                            crystalReport.ExportToDisk(ExportFormatType.CrystalReport, reportOutputLocal)
                        Case ExportType.PDF
                            crystalReport.ExportToDisk(ExportFormatType.PortableDocFormat, reportOutputLocal)
                        Case ExportType.Excel
                            crystalReport.ExportToDisk(ExportFormatType.Excel, reportOutputLocal)
                        Case ExportType.CSV
                            crystalReport.ExportToDisk(ExportFormatType.CharacterSeparatedValues, reportOutputLocal)
                        Case ExportType.Text
                            crystalReport.ExportToDisk(ExportFormatType.Text, reportOutputLocal)
                        Case ExportType.TabSeparated
                            crystalReport.ExportToDisk(ExportFormatType.TabSeperatedText, reportOutputLocal)
                        Case ExportType.Word
                            crystalReport.ExportToDisk(ExportFormatType.WordForWindows, reportOutputLocal)
                        Case ExportType.ExcelData
                            crystalReport.ExportToDisk(ExportFormatType.ExcelRecord, reportOutputLocal)
                        Case ExportType.RichText
                            crystalReport.ExportToDisk(ExportFormatType.RichText, reportOutputLocal)
                        Case ExportType.EditableRTF
                            crystalReport.ExportToDisk(ExportFormatType.EditableRTF, reportOutputLocal)
                    End Select

                    ' Copy then delete, so after a successful delivery the local scheduled-output
                    ' folder keeps no file.
                    File.Copy(reportOutputLocal, fileName, True)
                    File.Delete(reportOutputLocal)

                    ' Viewer numbers 0 to 5 map to the keys "ReportExported" and "ReportExported1"
                    ' to "ReportExported5"; any other number sets no flag.
                    Select Case viewerNumber
                        Case 0
                            HttpContext.Current.Session("ReportExported") = "true"
                        Case 1
                            HttpContext.Current.Session("ReportExported1") = "true"
                        Case 2
                            HttpContext.Current.Session("ReportExported2") = "true"
                        Case 3
                            HttpContext.Current.Session("ReportExported3") = "true"
                        Case 4
                            HttpContext.Current.Session("ReportExported4") = "true"
                        Case 5
                            HttpContext.Current.Session("ReportExported5") = "true"
                    End Select

                End If
            Catch ex As Exception
                LogException(ex, "CommonWeb.CheckSendTo - Save File")
            End Try


            Try
                ' Runs even when the file step failed or was skipped.
                Dim emailOptionValue As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(docID, "SendToEmailEnabled")
                If (emailOptionValue.Length > 0 AndAlso CType(emailOptionValue, Boolean)) Then
                    Dim outputType As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(docID, "SendToEmailOutputType")
                    Dim sendToEmailEnabled As Boolean = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(docID, "SendToEmailEnabled")
                    Dim fromEmail As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(docID, "SendToEmailFrom")
                    Dim toEmail As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(docID, "SendToEmailTo")
                    Dim subject As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(docID, "SendToEmailSubject")
                    Dim message As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(docID, "SendToEmailMessage")

                    ' The name is the document title plus a timestamp down to hundredths of a
                    ' second. It passes through GetoutputFileName, so placeholders in the title
                    ' are expanded and the output type's extension is added.
                    Dim outputFileName As String = GetoutputFileName(FenreNix.Document.GetDocumentByID(docID).Title + "_" + DateTime.Now.ToString("yyyy_MM_dd HHmmssff"), CInt(outputType), docID, crystalReport)

                    outputFileName = ConfigurationManager.AppSettings("BasePath") + "\Data\ScheduledOutput\" + outputFileName

                    Select Case CInt(outputType)
                        Case ExportType.CrystalReport
                            crystalReport.ExportToDisk(ExportFormatType.CrystalReport, outputFileName)
                        Case ExportType.PDF
                            crystalReport.ExportToDisk(ExportFormatType.PortableDocFormat, outputFileName)
                        Case ExportType.Excel
                            crystalReport.ExportToDisk(ExportFormatType.Excel, outputFileName)
                        Case ExportType.CSV
                            crystalReport.ExportToDisk(ExportFormatType.CharacterSeparatedValues, outputFileName)
                        Case ExportType.Text
                            crystalReport.ExportToDisk(ExportFormatType.Text, outputFileName)
                        Case ExportType.TabSeparated
                            crystalReport.ExportToDisk(ExportFormatType.TabSeperatedText, outputFileName)
                        Case ExportType.Word
                            crystalReport.ExportToDisk(ExportFormatType.WordForWindows, outputFileName)
                        Case ExportType.ExcelData
                            crystalReport.ExportToDisk(ExportFormatType.ExcelRecord, outputFileName)
                        Case ExportType.RichText
                            crystalReport.ExportToDisk(ExportFormatType.RichText, outputFileName)
                        Case ExportType.EditableRTF
                            crystalReport.ExportToDisk(ExportFormatType.EditableRTF, outputFileName)
                    End Select


                    ' The Finally deletes the attachment whether or not the send succeeds. A send
                    ' failure still propagates to the outer Catch, so the session flag below is
                    ' set only after a successful send.
                    Try
                        Dorveno.RSCommon.SendEmail(toEmail, fromEmail, subject, message, outputFileName)
                    Finally
                        'clean up - delete file as it is attached to the email already and no longer needed here
                        File.Delete(outputFileName)
                    End Try

                    Select Case viewerNumber
                        Case 0
                            HttpContext.Current.Session("ReportExported") = "true"
                        Case 1
                            HttpContext.Current.Session("ReportExported1") = "true"
                        Case 2
                            HttpContext.Current.Session("ReportExported2") = "true"
                        Case 3
                            HttpContext.Current.Session("ReportExported3") = "true"
                        Case 4
                            HttpContext.Current.Session("ReportExported4") = "true"
                        Case 5
                            HttpContext.Current.Session("ReportExported5") = "true"
                    End Select
                End If
            Catch ex As Exception
                LogException(ex, "CommonWeb.CheckSendTo - Email File")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Expands placeholders in a base name and appends the extension for outputType. The order is
    ''' one [Date:format] token, [Date] or [DATE], [DateTime], [FileName] and [Title], [DocID] or
    ''' [DOCID], [ParameterN], then removal of characters not allowed in Windows file names. Because
    ''' cleanup runs last, substituted titles and parameter values are cleaned too.
    ''' </summary>
    Private Shared Function GetoutputFileName(ByVal outputFileName As String, ByVal outputType As Integer, ByVal docID As Integer, ByVal crystalReport As ReportDocument) As String

        If outputFileName.Contains("[Date:") Or outputFileName.Contains("[DATE:") Then
            Dim index As Integer
            Dim part1 As String
            Dim part2 As String
            Dim endIndex As Integer
            Dim formatText As String
            Dim remainder As String

            ' Only the first [Date:...] token is expanded, and the mixed-case form is searched
            ' first. "Sales [Date:yyyy/MM/dd]" splits into part1 "Sales ", formatText "yyyy/MM/dd"
            ' and an empty remainder.
            index = outputFileName.IndexOf("[Date:")
            If index = -1 Then
                index = outputFileName.IndexOf("[DATE:")
            End If
            part1 = outputFileName.Substring(0, index)
            ' 6 is the length of both "[Date:" and "[DATE:".
            remainder = outputFileName.Substring(index + 6)
            endIndex = remainder.IndexOf("]")
            formatText = remainder.Substring(0, endIndex)

            part2 = Now.ToString(formatText)

            'Remove special characters from the file name
            part2 = part2.Replace("\", "-")
            part2 = part2.Replace("/", "-")
            ' Colons become spaces here, so a format HH:mm gives hours and minutes separated by a
            ' space rather than run together by the later cleanup.
            part2 = part2.Replace(":", " ")

            remainder = remainder.Substring(endIndex + 1)
            outputFileName = part1 + part2 + remainder
        End If

        If outputFileName.Contains("[Date]") Then

            ' [Date] and [DATE] both give yyyy_MM_dd, and every occurrence is replaced.
            Dim dateNow As String = Now.ToString("yyyy_MM_dd")
            outputFileName = outputFileName.Replace("[Date]", dateNow)
        End If

        If outputFileName.Contains("[DATE]") Then
            Dim dateNow As String = Now.ToString("yyyy_MM_dd")
            outputFileName = outputFileName.Replace("[DATE]", dateNow)
        End If

        If outputFileName.Contains("[DateTime]") Then

            ' HH is the 24-hour clock, so morning and afternoon runs get different names.
            Dim dateNow As String = Now.ToString("yyyy_MM_dd HHmmss")
            outputFileName = outputFileName.Replace("[DateTime]", dateNow)
        End If

        If outputFileName.Contains("[FileName]") OrElse outputFileName.Contains("[Title]") Then
            Dim doc As FenreNix.Document = FenreNix.Document.GetDocumentByID(docID)
            Dim fileName As String = doc.FileName
            Dim title As String = doc.Title

            If outputFileName.Contains("[FileName]") Then
                Dim idx As Integer = fileName.LastIndexOf(".")
                If idx <> -1 Then
                    ' Removes the dot and the three characters after it, so "Sales.rpt" becomes
                    ' "Sales".
                    fileName = fileName.Remove(idx, 4)
                End If
                outputFileName = outputFileName.Replace("[FileName]", fileName)
            End If

            If outputFileName.Contains("[Title]") Then
                outputFileName = outputFileName.Replace("[Title]", title)
            End If
        End If

        If outputFileName.Contains("[DocID]") Then
            outputFileName = outputFileName.Replace("[DocID]", docID.ToString())
        End If

        If outputFileName.Contains("[DOCID]") Then
            outputFileName = outputFileName.Replace("[DOCID]", docID.ToString())
        End If

        If outputFileName.Contains("[Parameter") Then

            Dim paramDef As ParameterFieldDefinition
            Dim paramValue As String = ""

            'expect a parameter
            Dim params As New System.Web.UI.WebControls.ParameterCollection
            ' N counts parameters from 1 in DataDefinition order. Linked subreport parameters are
            ' skipped but still counted, so numbers follow the report's full list.
            Dim index As Integer = 1
            For Each paramDef In crystalReport.DataDefinition.ParameterFields
                Dim blnIsValid As Boolean = True
                Dim paramName As String = "[Parameter" + index.ToString() + "]"
                paramValue = ""
                If outputFileName.Contains(paramName) Then
                    If paramDef.ReportName <> "" Then
                        If paramDef.IsLinked Then
                            blnIsValid = False
                        End If
                    End If

                    If blnIsValid Then
                        ' A parameter with no current values leaves its placeholder in the name
                        ' unchanged.
                        If paramDef.CurrentValues.Count > 0 Then
                            Dim paramFieldValues = paramDef.CurrentValues
                            Select Case paramDef.DiscreteOrRangeKind
                                Case CrystalDecisions.Shared.DiscreteOrRangeKind.DiscreteValue
                                    For Each obj As CrystalDecisions.Shared.ParameterDiscreteValue In paramDef.CurrentValues
                                        ' Discrete values are joined with commas, so values 5 and
                                        ' 7 give "5,7". Range parameters add nothing, and their
                                        ' placeholder is replaced with an empty string.
                                        paramValue += obj.Value.ToString + ","
                                    Next
                                Case CrystalDecisions.Shared.DiscreteOrRangeKind.RangeValue

                            End Select
                            If paramValue.EndsWith(",") Then
                                paramValue = paramValue.Remove(paramValue.LastIndexOf(","))
                            End If
                            outputFileName = outputFileName.Replace(paramName, paramValue)
                        End If
                    End If
                End If
                index = index + 1
            Next        'parameters
        End If          'outputFileName.Contains("[Parameter")

        ' Backslash and slash become dashes and the other forbidden characters are removed, so
        ' substituted values cannot add folders to the path.
        outputFileName = outputFileName.Replace("\", "-")
        outputFileName = outputFileName.Replace("/", "-")
        outputFileName = outputFileName.Replace(":", "")
        outputFileName = outputFileName.Replace("*", "")
        outputFileName = outputFileName.Replace("?", "")
        outputFileName = outputFileName.Replace("<", "")
        outputFileName = outputFileName.Replace(">", "")
        outputFileName = outputFileName.Replace("|", "")


        ' Word, rich text and editable RTF all get ".rtf", and text and tab-separated both get
        ' ".txt"; a code without a case gets no extension.
        Select Case outputType
            Case ExportType.CrystalReport
                outputFileName = outputFileName + ".rpt"
            Case ExportType.PDF
                outputFileName = outputFileName + ".pdf"
            Case ExportType.Excel
                outputFileName = outputFileName + ".xls"
            Case ExportType.CSV
                outputFileName = outputFileName + ".csv"
            Case ExportType.Text
                outputFileName = outputFileName + ".txt"
            Case ExportType.TabSeparated
                outputFileName = outputFileName + ".txt"
            Case ExportType.Word
                outputFileName = outputFileName + ".rtf"
            Case ExportType.ExcelData
                outputFileName = outputFileName + ".xlsx"
            Case ExportType.RichText
                outputFileName = outputFileName + ".rtf"
            Case ExportType.EditableRTF
                outputFileName = outputFileName + ".rtf"
        End Select

        Return outputFileName
    End Function
End Class
End Namespace
