' Builds the page that replays a recorded remote session in the browser: a head carrying an inline
' playRecording script, and a form holding two script managers, a canvas playback area and two
' hidden fields. FrameworkInitialize calls BuildControlTree, which assembles the tree through the
' Build functions; several of them also store their control in the matching inherited field.
' RenderHead1 is the head's custom render method. It splices the client IDs of the two hidden
' fields and the session's GatewayURL between the ScriptStart, ScriptMiddle and ScriptEnd
' constants. The resulting script chooses a websocket playback path from the connection type held
' in a hidden field.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace ASP
    Public Class admin_remotesessions_playrecording_aspx
        Inherits Global.admin_remotesessions_playrecording

        ''' <summary>
        ''' Loads nine script files by paths relative to this page's folder, then opens the inline
        ''' script. The text ends inside an open getElementById(' call, so RenderHead1 must write
        ''' the file-name field's client ID immediately after it, followed by the text that closes
        ''' the call.
        ''' </summary>
        Private Const ScriptStart As String = vbCrLf &
            "    <script type=""text/javascript"" src=""../../Scripts/remotesessions/mousedwebsocket-min.js""></script>" & vbCrLf &
            "    <script type=""text/javascript"" src=""../../Scripts/remotesessions/keyboardcode-min.js""></script>" & vbCrLf &
            "    <script type=""text/javascript"" src=""../../Scripts/remotesessions/keysymdef-min.js""></script>" & vbCrLf &
            "    <script type=""text/javascript"" src=""../../Scripts/remotesessions/remoting.js""></script>" & vbCrLf &
            "    <script type=""text/javascript"" src=""../../Scripts/remotesessions/codecs/jpeg-min.js""></script>" & vbCrLf &
            "    <script type=""text/javascript"" src=""../../Scripts/remotesessions/codecs/raw-min.js""></script>" & vbCrLf &
            "    <script type=""text/javascript"" src=""../../Scripts/remotesessions/canvas-display.js""></script>" & vbCrLf &
            "    <script type=""text/javascript"" src=""../../Scripts/remotesessions/playbackinfo.js""></script>" & vbCrLf &
            "    <script type=""text/javascript"" src=""../../Scripts/remotesessions/window.js""></script>" & vbCrLf &
            "    <script type=""text/javascript"">" & vbCrLf & vbCrLf &
            "        function playRecording() {" & vbCrLf & vbCrLf &
            "            var FullFileName = document.getElementById('"

        ''' <summary>
        ''' Closes the second getElementById call and opens a JavaScript string literal. RenderHead1
        ''' writes the gateway URL next, and ScriptEnd supplies the closing quote.
        ''' </summary>
        Private Const ScriptMiddle As String = "').value;" & vbCrLf &
            "            var GatewayURL = """

        ''' <summary>
        ''' With gateway G and file F, an 'RDP' type opens G + "/playback?file=" + F and a 'VNC'
        ''' type opens G + "/vncplayback?file=" + F. Any other type value, including an empty one,
        ''' opens no websocket.
        ''' </summary>
        Private Const ScriptEnd As String = """;" & vbCrLf & vbCrLf &
            "            if (RemoteConnectionType == 'RDP') {" & vbCrLf &
            "                getWebSocket(GatewayURL + ""/playback?file="" + FullFileName, sessionStart, errorHandler);" & vbCrLf &
            "            }" & vbCrLf &
            "            else if (RemoteConnectionType == 'VNC') {" & vbCrLf &
            "                getWebSocket(GatewayURL + ""/vncplayback?file="" + FullFileName, sessionStart, errorHandler);" & vbCrLf &
            "            }" & vbCrLf &
            "        }" & vbCrLf &
            "    </script>" & vbCrLf &
            "    "

        Public Sub New()
            Me.AppRelativeVirtualPath = "~/admin/remotesessions/playrecording.aspx"
            ' ScriptTimeout is measured in seconds, so requests for this page are allowed a very
            ' long run time.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means methods named like Page_Load are not bound to page events by name,
        ''' so any handlers must be attached explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        Private Function BuildDocumentStart() As LiteralControl
            Return New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html>" & vbCrLf)
        End Function

        Private Function BuildCompatibilityMeta() As HtmlMeta
            Dim meta As HtmlMeta = New HtmlMeta()
            CType(meta, IAttributeAccessor).SetAttribute("http-equiv", "X-UA-Compatible")
            meta.Content = "IE=edge,chrome=1"
            Return meta
        End Function

        Private Function BuildViewportMeta() As HtmlMeta
            Dim meta As HtmlMeta = New HtmlMeta()
            meta.Name = "viewport"
            meta.Content = "width = device-width, initial-scale = 1.0, user-scalable = yes, minimum-scale = 0.1, maximum-scale = 8"
            Return meta
        End Function

        Private Function BuildStylesheetLink() As HtmlLink
            Dim link As HtmlLink = New HtmlLink()
            link.Href = "~/App_Themes/stylesheet-8000.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        Private Function BuildTitle() As HtmlTitle
            Return New HtmlTitle()
        End Function

        ''' <summary>
        ''' Storing the control in litHead lets page code set its text. RenderHead1 renders it last,
        ''' after the title.
        ''' </summary>
        Private Function BuildLitHead() As Literal
            Dim literalControl As Literal = New Literal()
            litHead = literalControl
            literalControl.ID = "litHead"
            Return literalControl
        End Function

        ''' <summary>
        ''' The order of the five AddParsedSubObject calls fixes the Controls indexes 0 to 4 that
        ''' RenderHead1 reads. Inserting or reordering a child shifts those indexes and moves or
        ''' drops head content.
        ''' </summary>
        Private Function BuildHead1() As HtmlHead
            Dim headControl As HtmlHead = New HtmlHead("head")
            Head1 = headControl
            headControl.ID = "Head1"
            Dim parser As IParserAccessor = headControl
            parser.AddParsedSubObject(BuildCompatibilityMeta())
            parser.AddParsedSubObject(BuildViewportMeta())
            parser.AddParsedSubObject(BuildStylesheetLink())
            parser.AddParsedSubObject(BuildTitle())
            parser.AddParsedSubObject(BuildLitHead())
            headControl.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderHead1))
            Return headControl
        End Function

        ''' <summary>
        ''' Writes the two meta tags and the stylesheet link, then the inline script, then the title
        ''' and litHead. The script therefore sits after the stylesheet and before the title.
        ''' </summary>
        Private Sub RenderHead1(writer As HtmlTextWriter, parameterContainer As Control)
            parameterContainer.Controls(0).RenderControl(writer)
            parameterContainer.Controls(1).RenderControl(writer)
            parameterContainer.Controls(2).RenderControl(writer)
            writer.Write(ScriptStart)
            writer.Write(FileNameField.ClientID)
            writer.Write("').value;" & vbCrLf & "            var RemoteConnectionType = document.getElementById('")
            writer.Write(RemoteConnectionTypField.ClientID)
            writer.Write(ScriptMiddle)
            ' The session value is written verbatim between the quotes opened by ScriptMiddle. If
            ' the session holds nothing, the quotes stay empty and every playback URL becomes
            ' relative.
            writer.Write(Session("GatewayURL"))
            writer.Write(ScriptEnd)
            parameterContainer.Controls(3).RenderControl(writer)
            parameterContainer.Controls(4).RenderControl(writer)
        End Sub

        Private Function BuildBodyStart() As LiteralControl
            Return New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    ")
        End Function

        Private Function BuildFormStart() As LiteralControl
            Return New LiteralControl(vbCrLf & "        ")
        End Function

        Private Function BuildRadScriptManager1() As RadScriptManager
            Dim manager As RadScriptManager = New RadScriptManager()
            RadScriptManager1 = manager
            manager.ID = "RadScriptManager1"
            ' AsyncPostBackTimeout is in seconds, so 3600 gives asynchronous postbacks one hour.
            manager.AsyncPostBackTimeout = 3600
            Return manager
        End Function

        Private Function BuildManagerSpacer() As LiteralControl
            Return New LiteralControl(vbCrLf & "        ")
        End Function

        Private Function BuildRadAjaxManager1() As RadAjaxManager
            Dim manager As RadAjaxManager = New RadAjaxManager()
            RadAjaxManager1 = manager
            ' The skin is applied before the ID is set. The timeout below is added as a plain
            ' string attribute rather than a typed property.
            manager.ApplyStyleSheetSkin(Me)
            manager.ID = "RadAjaxManager1"
            CType(manager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            Return manager
        End Function

        ''' <summary>
        ''' Static markup whose element ids are written literally and are not renamed by naming
        ''' containers. Client scripts can therefore find the canvas, cursor, copy dialog and seek
        ''' bar by these exact ids.
        ''' </summary>
        Private Function BuildPlaybackArea() As LiteralControl
            Return New LiteralControl(vbCrLf & vbCrLf & vbCrLf &
                "        <div style=""height: 100% !important;"">" & vbCrLf &
                "            <canvas id=""remotectrl"" style=""border: 1px solid #222;""></canvas>" & vbCrLf &
                "            <div id=""cursorID"" class=""cursor-node"" focus=""false"" title=""(10, 24)"" style=""position: absolute; top: 10px; display: none; width: 10px; height: 16px; -webkit-transition: opacity, background-color 100ms linear; transition: opacity, background-color 100ms linear; border-color: rgba(255, 0, 0, 0.498039); left: 0px; opacity: 1; background-color: rgba(255, 0, 0, 0.498039);""></div>" & vbCrLf &
                "            <div id=""copydialog"" style=""display:none; width:80%; height:80%"">" & vbCrLf &
                "                <textarea  id=""copytextarea"" style=""width:100%;height:100%;resize:none;"">" & vbCrLf &
                "                </textarea>" & vbCrLf &
                "            </div>" & vbCrLf &
                "            <div id=""seekbar"" class=""seekbar"">" & vbCrLf &
                "                <div id=""seekpos"" class=""seekpos""></div>" & vbCrLf &
                "            </div>  " & vbCrLf &
                "        </div>" & vbCrLf & vbCrLf &
                "        ")
        End Function

        ''' <summary>
        ''' The field starts empty. Because RenderHead1 reads ClientID at render time, changing this
        ''' ID still keeps the generated script's lookup in step. If the value is still empty when
        ''' playRecording runs, the file parameter is sent empty.
        ''' </summary>
        Private Function BuildFileNameField() As HiddenField
            Dim field As HiddenField = New HiddenField()
            FileNameField = field
            field.ID = "FileNameField"
            field.Value = ""
            Return field
        End Function

        Private Function BuildFieldSpacer() As LiteralControl
            Return New LiteralControl(vbCrLf & "        ")
        End Function

        ''' <summary>
        ''' Holds the connection type the script compares against 'RDP' and 'VNC'. The comparison is
        ''' case-sensitive, so other spellings open no connection.
        ''' </summary>
        Private Function BuildRemoteConnectionTypField() As HiddenField
            Dim field As HiddenField = New HiddenField()
            RemoteConnectionTypField = field
            field.ID = "RemoteConnectionTypField"
            field.Value = ""
            Return field
        End Function

        Private Function BuildFormEnd() As LiteralControl
            Return New LiteralControl(vbCrLf & "    ")
        End Function

        ''' <summary>
        ''' The script manager is added before the ajax manager and the playback markup, so it is
        ''' already in the form when the controls after it are built.
        ''' </summary>
        Private Function BuildForm1() As HtmlForm
            Dim formControl As HtmlForm = New HtmlForm()
            form1 = formControl
            formControl.ID = "form1"
            Dim parser As IParserAccessor = formControl
            parser.AddParsedSubObject(BuildFormStart())
            parser.AddParsedSubObject(BuildRadScriptManager1())
            parser.AddParsedSubObject(BuildManagerSpacer())
            parser.AddParsedSubObject(BuildRadAjaxManager1())
            parser.AddParsedSubObject(BuildPlaybackArea())
            parser.AddParsedSubObject(BuildFileNameField())
            parser.AddParsedSubObject(BuildFieldSpacer())
            parser.AddParsedSubObject(BuildRemoteConnectionTypField())
            parser.AddParsedSubObject(BuildFormEnd())
            Return formControl
        End Function

        Private Function BuildDocumentEnd() As LiteralControl
            Return New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
        End Function

        Private Sub BuildControlTree(ctrl As admin_remotesessions_playrecording_aspx)
            ' Setting Always forces view state to be encrypted whether or not any control requests
            ' it. InitializeCulture runs before any child control is created, so the controls are
            ' built under the request's culture.
            ctrl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            InitializeCulture()
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildDocumentStart())
            parser.AddParsedSubObject(BuildHead1())
            parser.AddParsedSubObject(BuildBodyStart())
            parser.AddParsedSubObject(BuildForm1())
            parser.AddParsedSubObject(BuildDocumentEnd())
        End Sub

        ''' <summary>
        ''' The base initialisation runs first, then the tree is built. ValidateInput is called
        ''' last, which turns on validation of the request's form, query and cookie values when they
        ''' are read.
        ''' </summary>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
            Request.ValidateInput()
        End Sub

        Public Overrides Function GetTypeHashCode() As Integer
            Return 1978599761
        End Function

    End Class
End Namespace
