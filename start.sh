#!/bin/bash
# Starts NowTunes as this machine can run it: built for net48 and run by Mono, with the stand-ins from
# stubs/ (the player's track list, the web services replacement as the HTTP proxy, the browser), under
# Xvfb with a window manager and a tray (openbox, trayer) when there is no display.
cd "$(dirname "$0")"
dotnet build 001_NowTunes/src/NowTunes.vbproj -nologo -v q || exit 1
export ITUNES_TRACKS="${ITUNES_TRACKS:-$PWD/stubs/iTunesLib/tracks.txt}"
export PATH="$PWD/stubs/browser:$PATH"
if [ -z "$http_proxy" ]; then
  /usr/bin/python3 stubs/webservices/webservices.py 8080 &
  trap 'kill $!' EXIT
  export http_proxy=http://127.0.0.1:8080
fi
program="mono 001_NowTunes/src/bin/Debug/net48/NowTunes.exe"
if [ -z "$DISPLAY" ]; then
  xvfb-run -a -s "-screen 0 1024x768x24" bash -c "openbox & trayer --edge bottom --align right --widthtype pixel --width 120 & $program"
else
  $program
fi
