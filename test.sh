#!/bin/bash
# Builds everything and runs all tests (NowTunes.slnx). The Windows Forms tests run on their own Xvfb
# display with a window manager (openbox), which minimising a window needs.
set -e
cd "$(dirname "$0")"
dotnet build NowTunes.slnx -nologo
exec xvfb-run -a -s "-screen 0 1024x768x24" bash -c 'openbox >/dev/null 2>&1 & sleep 1; dotnet test NowTunes.slnx --no-build'
