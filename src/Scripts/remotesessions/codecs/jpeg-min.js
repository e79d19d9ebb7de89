// A jpeg frame is a JPEG image; the promise gives the image once it is decoded.
function decodeJpeg(data) {
    var image = new Image();
    image.src = 'data:image/jpeg;base64,' + data;
    return image.decode().then(function () { return image; });
}
