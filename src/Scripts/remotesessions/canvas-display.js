function sizeDisplay(width, height) {
    var canvas = document.getElementById('remotectrl');
    canvas.width = width;
    canvas.height = height;
}

function drawFrame(image, x, y) {
    var context = document.getElementById('remotectrl').getContext('2d');
    if (image instanceof ImageData) {
        context.putImageData(image, x, y);
    } else {
        context.drawImage(image, x, y);
    }
}
