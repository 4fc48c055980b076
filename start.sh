#!/bin/bash
# Builds and starts the program under Mono: on the current DISPLAY, or under Xvfb when there is none.
# The ffmpeg.exe/ffprobe.exe stand-ins (stubs/ffmpeg) are placed in the program's bin/ folder, as a
# user places the Windows builds there by hand, and stubs/ is put on PATH for the explorer.exe stand-in.
set -e
here="$(cd "$(dirname "$0")" && pwd)"
dotnet build -nologo -v q "$here/src"
dotnet build -nologo -v q "$here/stubs/ffmpeg"
app="$here/src/bin/Debug"
mkdir -p "$app/bin"
cp "$here/stubs/ffmpeg/bin/Debug/ffmpeg.exe" "$here/stubs/ffmpeg/bin/Debug/ffprobe.exe" "$app/bin/"
export PATH="$here/stubs:$PATH"
if [ -n "$DISPLAY" ]; then
    exec mono "$app/WebHeaderVideoOptimizer.exe" "$@"
fi
exec xvfb-run -a -s "-ac -screen 0 1280x1024x24" mono "$app/WebHeaderVideoOptimizer.exe" "$@"
