// X keysym definitions: playback sends no input, so nothing here is called.
