#!/bin/sh
# Starts Zenvitor: builds it when it isn't built yet, starts the stand-in server (stubs/server) and runs the program
# under Mono, in Xvfb when there is no display. Arguments go to the program (e.g. /autoStart).
cd "$(dirname "$0")"
BIN=005_Zenvitor/src/Zenvitor/AudioRecorder/bin/Debug
[ -f "$BIN/Zenvitor.exe" ] || { sh stubs/native/build.sh && dotnet build Zenvitor.sln; } || exit 1
eval "$(stubs/server/run.sh)" || exit 1
# Windows Explorer stand-in (stubs/explorer): "open folder" hands the folder to xdg-open.
export PATH="$PWD/stubs/explorer:$PATH"
export ZENVITOR_VIDEO_HELPER="$PWD/stubs/server/yt-dlp"
cd "$BIN"
if [ -n "$DISPLAY" ]; then exec mono Zenvitor.exe "$@"; fi
exec xvfb-run -a -s '-screen 0 1280x1024x24' mono Zenvitor.exe "$@"
