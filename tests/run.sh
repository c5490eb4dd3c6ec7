#!/bin/bash
# Baut Programm, Stellvertreter und Tests und laesst die Tests unter Xvfb mit Mono laufen.
# Schlusszeile: "N passed, N failed".
set -o pipefail
cd "$(dirname "$0")"
dotnet build -v q -nologo CyviNor.Tests.vbproj || exit 1
OUT=bin/Debug/net48
RUNNER=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472)
cp "$RUNNER"/* "$OUT"/ && cp ../src/bin/Debug/net48/libcyvinorwin.so "$OUT"/
cd "$OUT"
rm -f Viewer_*.txt
LD_LIBRARY_PATH=$PWD MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" mono xunit.console.exe CyviNor.Tests.dll -parallel none -noshadow | tee xunit.log
rc=$?
read -r total failed errors < <(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \3 \2/p' xunit.log | tail -1)
total=${total:-0}; failed=${failed:-0}; errors=${errors:-0}
echo "$((total - failed)) passed, $((failed + errors)) failed"
[ "$rc" -eq 0 ] && [ "$total" -gt 0 ] && [ "$failed" -eq 0 ] && [ "$errors" -eq 0 ]
