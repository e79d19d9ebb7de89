Imports System.Configuration
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

''' <summary>
''' Puts the recording name and connection type from the query string into hidden fields, stores the
''' gateway address in session and queues playRecording() to run in the browser.
''' </summary>
Public Class admin_remotesessions_playrecording
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents Head1 As HtmlHead
    Protected WithEvents litHead As Literal
    Protected WithEvents form1 As HtmlForm
    Protected WithEvents RadScriptManager1 As RadScriptManager
    Protected WithEvents RadAjaxManager1 As RadAjaxManager
    Protected WithEvents FileNameField As HiddenField
    Protected WithEvents RemoteConnectionTypField As HiddenField

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        FileNameField.Value = Request.QueryString("file")
        RemoteConnectionTypField.Value = Request.QueryString("type")
        Session("GatewayURL") = ConfigurationManager.AppSettings("GatewayURL")
        ' The startup script is emitted at the end of the form, so both hidden fields already
        ' exist when playRecording() runs.
        ClientScript.RegisterStartupScript(Me.GetType(), "playRecording", "playRecording();", True)
    End Sub

End Class
