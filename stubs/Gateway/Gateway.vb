' Stand-in for the remote sessions gateway, a server that can't be had here. Started with its
' listen prefix and a recordings folder, it streams a recording over a websocket on /playback
' (RDP) and /vncplayback (VNC): each line of the file named by the "file" query value is one text
' message, in order, then the socket closes normally. Any other path, a request that is not a
' websocket, or a file the folder doesn't hold is answered 404.
'
' Recording format, one line a message: a header {"width":W,"height":H,"duration":MS}, then a line
' a frame {"time":MS,"x":X,"y":Y,"width":W,"height":H,"codec":"raw"|"jpeg","data":"<base64>"},
' where raw data is the RGBA bytes of the rectangle (W x H x 4) and jpeg data is a JPEG image.
Imports System.IO
Imports System.Net
Imports System.Net.WebSockets
Imports System.Text
Imports System.Threading

Module Gateway
    Sub Main(args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add(args(0))
        listener.Start()
        Do
            Dim context = listener.GetContext()
            Task.Run(Function() Play(context, args(1)))
        Loop
    End Sub

    Private Async Function Play(context As HttpListenerContext, folder As String) As Task
        Dim request = context.Request
        Dim recording = Path.Combine(folder, If(request.QueryString("file"), ""))
        If Not request.IsWebSocketRequest OrElse Not File.Exists(recording) OrElse
                (request.Url.AbsolutePath <> "/playback" AndAlso request.Url.AbsolutePath <> "/vncplayback") Then
            context.Response.StatusCode = 404
            context.Response.Close()
            Return
        End If
        Dim socket = (Await context.AcceptWebSocketAsync(Nothing)).WebSocket
        For Each line In File.ReadLines(recording)
            Await socket.SendAsync(Encoding.UTF8.GetBytes(line), WebSocketMessageType.Text, True, CancellationToken.None)
        Next
        Await socket.CloseAsync(WebSocketCloseStatus.NormalClosure, "", CancellationToken.None)
    End Function
End Module
