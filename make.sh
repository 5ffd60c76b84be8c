#!/usr/bin/env bash
# Builds everything, runs the tests, or starts the program.
#   ./make.sh build   native stand-in, the libraries, the program and the tests
#   ./make.sh test    build, then run every test under Mono and Xvfb
#   ./make.sh start [-SAVERES]   build, start the scale stand-in on 127.0.0.1:$SCALE_PORT
#                     (4001 by default) and CustomLangTools connected to it
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
XUNIT=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48

build() {
    gcc -shared -fPIC -O2 -Wall -o stubs/kernel32/libkernel32ini.so stubs/kernel32/profile.c
    dotnet build stubs/scale/Scale.vbproj -c Release -nologo -v q
    dotnet build tests/Tests.vbproj -c Release -nologo -v q
    dotnet build examples/ScaleExample/ScaleExample.vbproj -c Release -nologo -v q
    dotnet build 001_CustomLangTools/src/CustomLangTools.vbproj -c Release -nologo -v q
}

run_tests() {
    local out=tests/bin/Release
    # The runner sits beside the tests, so Application.StartupPath is the tests' folder.
    cp -n "$XUNIT"/* "$out"/ 2>/dev/null || true
    set +e
    timeout 1800 xvfb-run -a mono "$out/xunit.console.exe" "$out/Tests.dll" -noshadow -parallel none "$@" | tee /tmp/xunit.log
    local rc=${PIPESTATUS[0]}
    set -e
    local total failed errors
    total=$(sed -n 's/.*Total: \([0-9]*\),.*/\1/p' /tmp/xunit.log | tail -1)
    failed=$(sed -n 's/.*Failed: \([0-9]*\),.*/\1/p' /tmp/xunit.log | tail -1)
    errors=$(sed -n 's/.*Errors: \([0-9]*\),.*/\1/p' /tmp/xunit.log | tail -1)
    total=${total:-0}; failed=$(( ${failed:-0} + ${errors:-0} ))
    echo "$(( total - failed )) passed, $failed failed"
    [ "$rc" -eq 0 ] && [ "$failed" -eq 0 ] && [ "$total" -gt 0 ]
}

start() {
    local app=001_CustomLangTools/src/bin/Release port=${SCALE_PORT:-4001}
    mono stubs/scale/bin/Release/Scale.exe "$port" &
    local scale=$!
    trap 'kill $scale 2>/dev/null' EXIT
    # A Port.xml the user already has is kept.
    [ -f "$app/Port.xml" ] || printf '<?xml version="1.0"?>\n<Rs232>\n  <Port>0</Port>\n  <IPAddress>127.0.0.1</IPAddress>\n  <TCPPort>%s</TCPPort>\n</Rs232>\n' "$port" > "$app/Port.xml"
    (cd "$app" && mono CustomLangTools.exe "$@")
}

case "${1:-test}" in
    build) build ;;
    start) shift; build; start "$@" ;;
    test) shift || true; build; run_tests "$@" ;;
    *) echo "usage: $0 build|test|start" >&2; exit 2 ;;
esac
