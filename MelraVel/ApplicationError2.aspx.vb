' Shows the exception that an earlier request left in the session under "LastError" and lets the
' user mail it to support with their contact details. Page_Load rebuilds the shared _errMessage
' text on every request, postbacks included. It runs before the button handlers, so
' btnSubmit_Click always sends the text built in the same request.
Imports System.Net.Mail

Public Class ApplicationError2
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Error text shared between Page_Load and btnSubmit_Click; it stays empty when the session
    ''' holds no exception.
    ''' </summary>
    Private _errMessage As String = ""

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim productName As String = FenreNix.ReportConstant.GetReportConstantProductName()
        If (productName.Trim.Length > 0) Then
            Page.Title = productName + " :: " + Page.Title
        End If

        Dim serverError As Exception = Session("LastError")
        ' The outer exception contributes its message, source and stack trace; the inner ones
        ' below contribute only message and source.
        If Not serverError Is Nothing Then
            _errMessage += "Exception: " + serverError.Message + ControlChars.NewLine + ControlChars.NewLine
            _errMessage += "Source: " + serverError.Source + ControlChars.NewLine + ControlChars.NewLine
            _errMessage += "Stack Trace: " + serverError.StackTrace + ControlChars.NewLine + ControlChars.NewLine
            Dim inner As Exception = serverError.InnerException
            Dim innerMessage As String = ""
            Do While Not inner Is Nothing
                ' Each nesting level appends one "Inner Exception" and "Source" block set off by
                ' blank lines. An exception with two inner exceptions therefore adds two blocks,
                ' outermost first.
                innerMessage += String.Format("{0}{0}Inner Exception: {1}{0}{0}Source: {2}", ControlChars.NewLine, inner.Message, inner.Source)
                inner = inner.InnerException
            Loop
            If innerMessage.Trim.Length > 0 Then
                _errMessage += innerMessage
            End If
        Else
            _errMessage = ""
        End If

        'use this to change how the Error is displayed
        txtError.Text = _errMessage
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Response.Redirect("Home.aspx")
    End Sub

    Private Sub btnSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        ' Both e-mail and company are required; if either is empty the click does nothing and
        ' shows no message.
        If txtEmail.Text.Length <> 0 AndAlso txtCompany.Text.Length <> 0 Then
            Using _msg As New MailMessage()
                Try
                    Dim body As String = ""
                    body = String.Format("An error occurred within Dorveno.  " +
                                                                  "E-mail: {4}{1}{1}" +
                                                                  "Company Name: {0}{1}{1}" +
                                                                  "Comments: {2}{1}{1}" +
                                                                  "Below is the error.{1}{1}" +
                                                                  "{3}", txtCompany.Text, ControlChars.NewLine, txtComment.Text, _errMessage, txtEmail.Text)

                    Dorveno.RSCommon.SendEmail("support@reportvendor.example", "", "Dorveno", body, "")

                    ' Passing False keeps the response running instead of aborting the thread, so
                    ' the redirect raises no exception into the Catch below.
                    Response.Redirect("Home.aspx", False)
                Catch ex As Exception
                    System.Diagnostics.Trace.TraceError(ex.ToString())
                    ClientScript.RegisterStartupScript(Me.GetType(), "sendFailed", "alert('The error report could not be sent. Please try again later.');", True)
                End Try
            End Using
        End If
    End Sub

End Class
