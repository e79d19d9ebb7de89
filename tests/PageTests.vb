Imports System.Net
Imports System.Net.Http
Imports Xunit

Public Class PageTests
    Private Const PageUrl As String = "http://localhost:8080/admin/remotesessions/playrecording.aspx"
    ''' <summary>
    ''' One shared client serves both tests against a page already running on localhost:8080.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient()

    <Fact>
    Public Async Function PageCarriesQueryValuesAndGatewayURL() As Task
        Dim response = Await Client.GetAsync(PageUrl & "?file=meeting.rec&type=VNC")
        Dim html = Await response.Content.ReadAsStringAsync()
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        ' The [^>]* lets other attributes sit between id and value as long as both are in the same
        ' tag.
        Assert.Matches("id=""FileNameField""[^>]*value=""meeting.rec""", html)
        Assert.Matches("id=""RemoteConnectionTypField""[^>]*value=""VNC""", html)
        Assert.Contains("var GatewayURL = ""ws://localhost:8081"";", html)
        Assert.Contains("playRecording();", html)
    End Function

    <Fact>
    Public Async Function MarkupInQueryIsRefused() As Task
        ' %3Cscript%3E decodes to <script>, which ASP.NET request validation rejects before
        ' Page_Load runs.
        Dim response = Await Client.GetAsync(PageUrl & "?file=%3Cscript%3Ex&type=VNC")
        Dim html = Await response.Content.ReadAsStringAsync()
        ' The rejection shows as a 500 whose body names HttpRequestValidationException.
        Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode)
        Assert.Contains("HttpRequestValidationException", html)
        ' The canvas id is missing, so none of the page's own markup was rendered.
        Assert.DoesNotContain("remotectrl", html)
    End Function
End Class
