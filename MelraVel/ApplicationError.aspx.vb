' Shows a diagnostic page for a numbered error code passed in the query string, filling a heading,
' an error message, a cause and a resolution element, and then writes the message to a log.
' Page_Load reads the product name first, because the browser title, the heading and many per-code
' texts include it. The Error query value picks one branch of a single Select Case. Other query
' values such as Page, User, Folder, Report, DataSource, DataType, ErrNum and ErrDesc are read
' only by the branches that use them, and each is HTML-encoded before it goes into markup. The
' message text each branch builds is the same text handed to the log afterwards.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports FenreNix
''' <summary>
''' Code-behind for the error page. The ctl* elements it writes to are server-side HTML controls
''' declared in the page markup, and every branch sets all three of message, cause and resolution.
''' </summary>
Public Class ApplicationError
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the whole page in one pass: title and heading first, then the per-code texts, then
    ''' the log entry. Nothing is kept between requests, so each visit depends only on its query
    ''' string and the product name.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim sProductName As String = ReportConstant.GetReportConstantProductName()
        ' The title is prefixed only when the name has non-blank content. For example, a name
        ' "Reports" and a markup title "Error" give "Reports :: Error". A name made only of spaces
        ' leaves the title alone, but the untrimmed value is still used in the heading below.
        If sProductName.Trim.Length > 0 Then
            Page.Title = sProductName & " :: " & Page.Title
            sProductName = sProductName
        End If

        ' Codes are matched as exact strings, so "2" or "02" do not select "002" and fall to Case
        ' Else. When Error is missing, the value is Nothing, which Visual Basic compares as an
        ' empty string, so that also ends in Case Else.
        Dim sErrNumber As String = Request.QueryString("Error")
        ' Every branch assigns this message, and it is what the log entry receives after the
        ' Select, whichever code was chosen.
        Dim strErrorMsg As String = ""
        ' The calling page name is echoed as text. Encoding turns a value such as a<b into a&lt;b,
        ' so it shows literally instead of being read as markup.
        ctlPage.InnerHtml = HttpUtility.HtmlEncode(Request.QueryString("Page"))

        ' The heading is set before the code is examined, so it appears even for an unrecognized
        ' code.
        ctlHeading.InnerHtml = String.Format("Error occured in the {0} application.", sProductName)

        ' Each Case sets the message element to the same string it stores for the log. Cases that
        ' echo request data encode each value separately, because literal markup such as <br/> or
        ' <ul> elsewhere in the same text must stay unencoded.
        Select Case sErrNumber

            ' Raised when the product settings table cannot be read; the resolution expects that
            ' table to hold exactly one row.
            Case "001"
                strErrorMsg = "Error 001 - Unable to load report constants."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "Unable to load the report constants from the table ReportConstants"
                ctlResolution.InnerHtml = "Please verify this table contains one row of data"


            Case "002"
                strErrorMsg = "Error 002 - Unable to verify user."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ' Example: Error=002 with User=jsmith gives "Unable to verify that user jsmith is
                ' a valid user of" followed by the product name.
                ctlCause.InnerHtml = String.Format("Unable to verify that user {0} is a valid user of {1}.", HttpUtility.HtmlEncode(Request.QueryString("User")), sProductName)
                ctlResolution.InnerHtml = "Please verify this user is setup in the database."

            Case "003"
                strErrorMsg = "Error 003 - Unable to determine attributes for user."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = String.Format("Unable to determine attributes for user {0}", HttpUtility.HtmlEncode(Request.QueryString("User")))
                ctlResolution.InnerHtml = "Please verify this user has been assigned a valid role in the database."

            Case "004"
                strErrorMsg = "Error 004 - Unable to locate folder."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ' The folder value is taken from the Folder query parameter and placed after the
                ' product name in the cause text.
                ctlCause.InnerHtml = String.Format("A folder setup in the {0} database (folder: {1}) is not valid", sProductName, HttpUtility.HtmlEncode(Request.QueryString("Folder")))
                ctlResolution.InnerHtml = String.Format("The folder either does not exist or is not in the right location on the server (ReportFolders must be a subdirectory of the folder that contains the {0} program files). ", sProductName)

            Case "005"
                strErrorMsg = "Error 005 - No folders defined."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "There are no folders setup in the database."
                ctlResolution.InnerHtml = "The directories used to hold the Cyrstal Reports files must be defined in the database."

            Case "006"
                strErrorMsg = "Error 006 - Invalid call to the viewer"
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "The report name must be passed in the query string parameter rpt."
                ' The usage line shows the query parameter the viewer expects, so the resolution
                ' doubles as an example call.
                ctlResolution.InnerHtml = "Usage: ScheduleFile.aspx?rpt=ReportNumberOne.rpt"

            Case "007"
                strErrorMsg = "Error 007 - Invalid call to viewer"
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "The folder must be passed in the query string parameter Folder."
                ' Same usage hint as the previous code, extended with the Folder parameter that
                ' this failure reports as missing.
                ctlResolution.InnerHtml = "Usage: ScheduleFile.aspx?rpt=ReportNumberOne.rpt&Folder=Sample"

            Case "008"
                strErrorMsg = "Error 008 - Not authorized to folder."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "The user is not authorized to the folder " & HttpUtility.HtmlEncode(Request.QueryString("Folder"))
                ctlResolution.InnerHtml = String.Format("If the user is supposed to be authorized to the folder, grant access in the {0} database.", sProductName)

            Case "009"
                strErrorMsg = "Error 009 - No data in Viewers table."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "There is not any data in the Viewers table."
                ctlResolution.InnerHtml = "Verify that the database has not been altered."


            Case "010"
                strErrorMsg = "Error 010 - Unsupported Parameter Data Type."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ' The unsupported type comes from the DataType parameter, and the product name
                ' closes the sentence.
                ctlCause.InnerHtml = String.Format("The parameter data type {0} is not supported by {1}.", HttpUtility.HtmlEncode(Request.QueryString("DataType")), sProductName)
                ctlResolution.InnerHtml = "Please contact technical support."

            Case "011"
                strErrorMsg = "Error 011 - Unable to connect to data source."
                ctlErrorMessage.InnerHtml = strErrorMsg

                ' The cause is built in pieces because it combines three encoded request values:
                ' Report once and DataSource twice.
                Dim sbCause011 As New StringBuilder
                sbCause011.Append("Could not Execute Report ")
                sbCause011.Append(HttpUtility.HtmlEncode(Request.QueryString("Report")))
                sbCause011.Append(". Unable to connect to data source ")
                sbCause011.Append(HttpUtility.HtmlEncode(Request.QueryString("DataSource")))
                sbCause011.Append("A connection to ")
                sbCause011.Append(HttpUtility.HtmlEncode(Request.QueryString("DataSource")))
                sbCause011.Append(" was attempted using the connection defined in the Connections table and this connection is invalid.")

                ctlCause.InnerHtml = sbCause011.ToString
                ctlResolution.InnerHtml = String.Format("For secured data sources, {0} requires that a valid connection user id and password be saved in the report file or the Connections form in {0}.", sProductName)


            Case "012"
                strErrorMsg = "Error 012 - No Connection Defined"
                ctlErrorMessage.InnerHtml = strErrorMsg

                Dim sbCause012 As New StringBuilder
                sbCause012.Append("Could not Execute Report ")
                sbCause012.Append(HttpUtility.HtmlEncode(Request.QueryString("Report")))
                ' Unlike the neighbouring connection codes, this cause inserts literal <br/> tags
                ' between sentences, which render as line breaks because InnerHtml is not encoded.
                sbCause012.Append(".<br/>Unable to connect to data source ")
                sbCause012.Append(HttpUtility.HtmlEncode(Request.QueryString("DataSource")))
                sbCause012.Append("<br/>A connection to ")
                sbCause012.Append(HttpUtility.HtmlEncode(Request.QueryString("DataSource")))
                sbCause012.Append("  has not been defined in the Database Connections form.")

                ctlCause.InnerHtml = sbCause012.ToString
                ctlResolution.InnerHtml = String.Format("For secured data sources, {0} requires that a valid Database Connection be created.", sProductName)

            Case "013"
                strErrorMsg = "Error 013 - Null User Id or Password"
                ctlErrorMessage.InnerHtml = strErrorMsg

                ' Same layout as the other connection failures; only the final sentence differs,
                ' naming a Null user id or password.
                Dim sbCause013 As New StringBuilder
                sbCause013.Append("Could not Execute Report ")
                sbCause013.Append(HttpUtility.HtmlEncode(Request.QueryString("Report")))
                sbCause013.Append(". Unable to connect to data source ")
                sbCause013.Append(HttpUtility.HtmlEncode(Request.QueryString("DataSource")))
                sbCause013.Append("A connection to ")
                sbCause013.Append(HttpUtility.HtmlEncode(Request.QueryString("DataSource")))
                sbCause013.Append("   has been defined with a Null in UserId or Password in the Connections table.")

                ctlCause.InnerHtml = sbCause013.ToString
                ctlResolution.InnerHtml = String.Format("For secured data sources, {0} requires that a valid connection user id and password be saved in report file or the Connections form in {0}.", sProductName)

            Case "014"
                strErrorMsg = "Error 014 - Error occured while reading data from data source"
                ctlErrorMessage.InnerHtml = strErrorMsg

                ' The error number and description come from the caller through ErrNum and ErrDesc
                ' and are shown on separate lines after the report name.
                Dim sbCause014 As New StringBuilder
                sbCause014.Append("Could not Execute Report ")
                sbCause014.Append(HttpUtility.HtmlEncode(Request.QueryString("Report")))
                sbCause014.Append(". <br/>Error Number: ")
                sbCause014.Append(HttpUtility.HtmlEncode(Request.QueryString("ErrNum")))
                sbCause014.Append("<br/>Error Description: ")
                sbCause014.Append(HttpUtility.HtmlEncode(Request.QueryString("ErrDesc")))

                ctlCause.InnerHtml = sbCause014.ToString()
                ctlResolution.InnerHtml = "Verify the report runs correctly using Crystal Reports"

            Case "015"
                strErrorMsg = "Error 015 - Unable to create report object"
                ctlErrorMessage.InnerHtml = strErrorMsg

                ' Built the same way as the previous code, with ErrNum and ErrDesc under the
                ' report name; only the heading message differs.
                Dim sbCause015 As New StringBuilder
                sbCause015.Append("Could not Execute Report ")
                sbCause015.Append(HttpUtility.HtmlEncode(Request.QueryString("Report")))
                sbCause015.Append(". <br/>Error Number: ")
                sbCause015.Append(HttpUtility.HtmlEncode(Request.QueryString("ErrNum")))
                sbCause015.Append("<br/>Error Description: ")
                sbCause015.Append(HttpUtility.HtmlEncode(Request.QueryString("ErrDesc")))

                ctlCause.InnerHtml = sbCause015.ToString()
                ctlResolution.InnerHtml = "Verify the report runs correctly using Crystal Reports"

            Case "016"
                strErrorMsg = "Error 016 - Configuration Error when attempting to use existing Windows User ID."
                ctlErrorMessage.InnerHtml = strErrorMsg

                Dim sbCause016 As New StringBuilder
                ' The cause names the account the application is running as, which the caller
                ' passes in the User parameter.
                sbCause016.Append(sProductName)
                sbCause016.Append(" has been configured to use existing ")
                sbCause016.Append("Windows user ids in the system configuration ")
                sbCause016.Append("options but Integrated Windows Authentication is not ")
                sbCause016.Append("configured correctly. The application is running as user ")
                sbCause016.Append(HttpUtility.HtmlEncode(Request.QueryString("User")))
                sbCause016.Append(".")

                ctlCause.InnerHtml = sbCause016.ToString()

                ' The resolution is an HTML bulleted list. The product name is inserted unencoded
                ' at several points, while the tags around it are literal markup.
                Dim sbResolution016 As New StringBuilder
                sbResolution016.Append("In order to use Integrated Windows Authentication with ")
                sbResolution016.Append(sProductName)
                sbResolution016.Append(": <uL><li>The virtual directory containing ")
                sbResolution016.Append(sProductName)
                sbResolution016.Append(" must have Anonymous Access disabled and Integrated Windows Authentication enabled within IIS.</li>")
                sbResolution016.Append("<li>It is also necessary to correctly configure file permissions on the ")
                sbResolution016.Append(sProductName)
                sbResolution016.Append(" directories.</li>")
                sbResolution016.Append("<li>The Web.config file in the")
                sbResolution016.Append(sProductName)
                sbResolution016.Append(" directory must also be modified when changing the security mode.</li></ul>")

                ctlResolution.InnerHtml = sbResolution016.ToString()

            Case "017"
                strErrorMsg = "Error 017 - Invalid Product License"
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "You do not have a valid license to use this software."
                ctlResolution.InnerHtml = "Contact technical support to obtain a valid license"

            Case "018"
                strErrorMsg = "Error 018 - Expired Trial License"
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "Your 30 day trial license has expired."
                ctlResolution.InnerHtml = "Contact technical support to obtain a license"

            Case "019"
                strErrorMsg = "Error 019 - Unable to upload file while publishing a report."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "Review the Trace Log to determine the cause of this error. Most often this error is caused by lack of write permissions in the destination folder."
                ctlResolution.InnerHtml = "Review the Trace log and resolve the errors noted there."

            Case "020"
                strErrorMsg = "Error 020 - Not authorized to page."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "You must be setup as a report publisher to use this page."
                ctlResolution.InnerHtml = "Obtain authorization to use this page."

            Case "021"
                strErrorMsg = "Error 021 - Not authorized to page."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "You must be setup as a report scheduler to use this page."
                ctlResolution.InnerHtml = "Obtain authorization to use this page."

            Case "022"
                Dim userName As String = ""
                ' User is optional here. Without it the message omits the user part instead of
                ' ending with an empty name.
                If Request.QueryString("User") IsNot Nothing Then
                    userName = Request.QueryString("User")
                    strErrorMsg = "Error 022 - Not authorized to view page - User: " & userName
                Else
                    strErrorMsg = "Error 022 - Not authorized to view page"
                End If
                ' The whole message is encoded because it holds the raw user name. For example,
                ' User=<x> is shown as &lt;x&gt;. The log receives the unencoded message.
                ctlErrorMessage.InnerHtml = HttpUtility.HtmlEncode(strErrorMsg)
                ctlCause.InnerHtml = "You must be setup as an administrator to use this page."
                ctlResolution.InnerHtml = "Obtain authorization to use this page."

            Case "023"
                strErrorMsg = "Error 023 - All licenses in use."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "All licenses are currently being used."
                ctlResolution.InnerHtml = "Try again later or purchase additional licenses."

            Case "024"
                ' Both values are read into locals first and encoded only when formatted into the
                ' cause, in order: user, then report.
                Dim userNamePermission As String = Request.QueryString("User")
                Dim reportFileNamePermission As String = Request.QueryString("Report")
                strErrorMsg = "Error 024 - User is not authorized to run report."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = String.Format("The user ({0}) is not authorized to run report ({1})", HttpUtility.HtmlEncode(userNamePermission), HttpUtility.HtmlEncode(reportFileNamePermission))
                ctlResolution.InnerHtml = "Ask the administrator to grant permissions to this report."

            Case "025"
                strErrorMsg = "Error 025 - The Document ID could not be found."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "The Document ID was not passed in."
                ctlResolution.InnerHtml = "The Document ID must be passed in as part of the query string."

            Case "026"
                strErrorMsg = "Error 026 - The RS Express feature is turned off."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "The RS Express feature is disabled."
                ' This code has no resolution text, so the element is set to empty and keeps no
                ' markup-defined content.
                ctlResolution.InnerHtml = ""

            Case "027"
                strErrorMsg = "Error 027 - The RS Express Unique Key for this document was not passed in."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "The RS Express feature requires a unique key to be passed in for this document."
                ctlResolution.InnerHtml = "The query string needs to be updated to include the unique key for this document."

            Case "028"
                strErrorMsg = "Error 028 - The RS Express Unique Key is not valid for this document."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "The RS Express Unique Key that was passed in is not valid."
                ctlResolution.InnerHtml = "The query string needs to be updated to include the correct unique key for this document."

            Case "029"
                strErrorMsg = "Error 029 - The Job ID could not be found."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "The Job ID was not passed in."
                ctlResolution.InnerHtml = "The Job ID must be passed in as part of the query string."

            Case "030"
                strErrorMsg = "Error 030 - Unable to decrypt the user name."
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "The user listed in the query string was not able to be decrypted."
                ctlResolution.InnerHtml = "The option to use encrypted user name is turned on."

            Case "031"
                strErrorMsg = "Error 031 - Trusted System Name Is Not Valid"
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "The Trusted System name was not found in the system."
                ctlResolution.InnerHtml = "Check to make sure the Trusted System name is correct."

            Case "032"
                strErrorMsg = "Error 032 - Trusted User Name Is Not Valid"
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "The Trusted User name was not found in the system."
                ctlResolution.InnerHtml = "Check to make sure the Trusted User name is correct."
            ' The inactive user's name comes from the User parameter and is encoded before being
            ' placed between the parentheses.
            Case "033"
                strErrorMsg = "Error 033 - This Windows Integrated User is Not Active"
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "User (" & HttpUtility.HtmlEncode(Request.QueryString("User")) & ") has been marked as Not Active."
                ctlResolution.InnerHtml = "Check with the administrator to make this user active."

            Case "099"
                ' GetLastError returns the exception recorded for the current request. It can be
                ' Nothing, for example when the page is reached by a separate request, and then
                ' only the generic first line is shown and logged.
                Dim lastError As Exception = Server.GetLastError
                ' The message may hold newlines, the exception message and the stack trace. The
                ' same multi-line text goes to both the page and the log.
                strErrorMsg = "Error 099 - Undetermined page error." & ControlChars.NewLine
                If lastError IsNot Nothing Then
                    strErrorMsg &= String.Format("Error Message: {0}{1}", lastError.Message, ControlChars.NewLine)
                    strErrorMsg &= "Stack Trace: " & lastError.StackTrace
                End If
                ' The exception text is encoded as a whole, so markup characters in a message or
                ' stack trace show as text.
                ctlErrorMessage.InnerHtml = HttpUtility.HtmlEncode(strErrorMsg)
                ctlCause.InnerHtml = "This page has generated an unknown error, the error will be written to the log file"
                ctlResolution.InnerHtml = "Send the log file to Dorveno for resolution."

            ' Reached for an unknown code, a code in a different format such as "2", or no Error
            ' parameter at all. The call is still logged with this message.
            Case Else
                strErrorMsg = "Invalid Call to this page"
                ctlErrorMessage.InnerHtml = strErrorMsg
                ctlCause.InnerHtml = "Unrecognized error code."
                ctlResolution.InnerHtml = "Pass a recognized error code in the query string."

        End Select

        ' The log is written after the Select for every path, including Case Else, with the source
        ' "ApplicationError" and the category "Error". Close follows WriteEntry so the log object
        ' is released once the single entry is written.
        Dim log As New EVSATOLog()
        log.WriteEntry("ApplicationError", "Error", strErrorMsg)
        log.Close()
    End Sub

End Class
