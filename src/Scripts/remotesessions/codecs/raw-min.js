// A raw frame is the RGBA bytes of its rectangle.
function decodeRaw(data, width, height) {
    var bytes = Uint8ClampedArray.from(atob(data), function (c) { return c.charCodeAt(0); });
    return new ImageData(bytes, width, height);
}
