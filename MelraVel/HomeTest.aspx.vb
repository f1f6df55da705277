Imports DevExpress.Web.ASPxTreeView
Imports DevExpress.Web.ASPxNavBar
Imports System.Web.UI
Imports System.IO

Public Class HomeTest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loads the navigation XML into XmlDataSource1 during Init and binds rsTreeNav to it.
    ''' </summary>
    Private Sub HomeTest_Init(sender As Object, e As EventArgs) Handles Me.Init
        Dim sr As New StreamReader(Server.MapPath("~/Data/rsNav.xml"))
        ' Read errors are swallowed, leaving the data source without data, but a missing file
        ' still throws from the reader constructor above.
        Try
            XmlDataSource1.Data = sr.ReadToEnd
        Catch ex As Exception
            'do nothing
        Finally
            ' Finally closes the reader whether or not reading succeeded.
            sr.Close()
        End Try

        rsTreeNav.DataSourceID = "XmlDataSource1"
        rsTreeNav.DataBind()


    End Sub


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
