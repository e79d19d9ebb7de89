// Opens the websocket to the gateway and hands it to onOpen once it is open.
function getWebSocket(url, onOpen, onError) {
    var socket = new WebSocket(url);
    socket.onopen = function () { onOpen(socket); };
    socket.onerror = onError;
    return socket;
}
