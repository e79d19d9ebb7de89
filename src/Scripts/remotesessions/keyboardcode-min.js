// Keyboard input codes: playback sends no input, so nothing here is called.
