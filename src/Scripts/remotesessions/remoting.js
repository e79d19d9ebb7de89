// Plays the messages of a recording: the first is the header, each one after it a frame.
// Frames are decoded one after another, so that they are drawn in the order they came.
function sessionStart(socket) {
    var header = null;
    var played = Promise.resolve();
    socket.onmessage = function (event) {
        var message = JSON.parse(event.data);
        if (!header) {
            header = message;
            sizeDisplay(header.width, header.height);
            return;
        }
        played = played.then(function () {
            return message.codec == 'jpeg' ? decodeJpeg(message.data) : decodeRaw(message.data, message.width, message.height);
        }).then(function (image) {
            drawFrame(image, message.x, message.y);
            showPlaybackTime(message.time, header.duration);
        });
    };
}

function errorHandler() {
    alert('The recording could not be played.');
}
