#!/usr/bin/env bash
# Builds every part of FileBarricader 2004 into bin/; "bash build.sh test" also runs the tests.
# Installs what is missing (Debian's mono-complete, xvfb, gcc), builds the Windows DLL stand-in
# and maps those DLL names to it for Mono in ~/.mono/config, so every program finds it, a
# self-decrypting program copied anywhere included.
set -euo pipefail
cd "$(dirname "$0")"
top=$(pwd)

missing=""
command -v mono >/dev/null || missing="$missing mono-complete"
command -v xvfb-run >/dev/null || missing="$missing xvfb xauth"
command -v gcc >/dev/null || missing="$missing gcc"
command -v xdotool >/dev/null || missing="$missing xdotool"
if [ -n "$missing" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi

mkdir -p bin
gcc -shared -fPIC -O2 -Wall -o bin/libwinstub.so stubs/winapi.c

mkdir -p ~/.mono
{
    echo '<configuration>'
    for dll in kernel32 user32 advapi32 shell32 ole32; do
        echo "  <dllmap dll=\"i:$dll.dll\" target=\"$top/bin/libwinstub.so\" />"
    done
    echo '</configuration>'
} > ~/.mono/config

dotnet build tests/FileBarricaderTests.vbproj -nologo -v quiet -clp:ErrorsOnly

if [ "${1:-}" = "test" ]; then
    export MONO_IOMAP=all
    # The tests' registry (Mono keeps HKEY_CURRENT_USER under ~/.mono) is their own.
    rm -rf bin/home && mkdir -p bin/home/.mono && cp ~/.mono/config bin/home/.mono/
    export HOME="$top/bin/home"
    set +e
    xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono bin/xunit.console.exe bin/FileBarricaderTests.dll -noappdomain -parallel none | tee bin/test.log
    status=${PIPESTATUS[0]}
    set -e
    total=$(sed -n 's/.*Total: \([0-9]*\),.*/\1/p' bin/test.log | tail -1)
    failed=$(sed -n 's/.*Failed: \([0-9]*\),.*/\1/p' bin/test.log | tail -1)
    errors=$(sed -n 's/.*Errors: \([0-9]*\),.*/\1/p' bin/test.log | tail -1)
    failed=$(( ${failed:-0} + ${errors:-0} ))
    echo "$(( ${total:-0} - failed )) passed, $failed failed"
    [ "$status" -eq 0 ] && [ -n "$total" ] && [ "$total" -gt 0 ]
fi
