#!/bin/bash
# Baut und startet AlphaViewer. Ohne Bildschirm (kein DISPLAY) laeuft er unter Xvfb.
cd "$(dirname "$0")"
dotnet build -v q -nologo src/CyviNor.vbproj || exit 1
cd src/bin/Debug/net48
if [ -z "$DISPLAY" ]; then
    exec env LD_LIBRARY_PATH=$PWD MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" mono CyviNor.exe
fi
exec env LD_LIBRARY_PATH=$PWD MONO_IOMAP=all mono CyviNor.exe
