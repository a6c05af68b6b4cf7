#!/usr/bin/env bash
# Installa ciò che manca (Mono, socat, Xvfb), compila il programma e i test, lancia i test.
set -euo pipefail
cd "$(dirname "$0")"
PACCHETTI="mono-devel libmono-system-windows-forms4.0-cil socat xvfb xauth"
if ! dpkg -s $PACCHETTI >/dev/null 2>&1; then
    apt-get update
    apt-get install -y --no-install-recommends $PACCHETTI
fi
gcc -shared -fPIC -o stubs/ptyshim.so stubs/ptyshim.c -ldl
dotnet build tests -c Release
xvfb-run -a env LD_PRELOAD="$PWD/stubs/ptyshim.so" mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
    tests/bin/Release/net48/GalreNia.Tests.dll
