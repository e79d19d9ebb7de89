// Window handling of live sessions: playback calls nothing here.
