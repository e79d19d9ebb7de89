function showPlaybackTime(time, duration) {
    document.getElementById('seekpos').style.width = (100 * time / duration) + '%';
}
