#!/usr/bin/env bash
# Builds everything and starts the host stand-in with the add-in loaded. The optional argument is
# the host version (226.00.00.00 where none is given). README.md lists the lines it reads.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build stubs/host/SEHost.vbproj -nologo -v q >&2
dotnet build src/galbedor.vbproj -nologo -v q >&2
dotnet build stubs/tbk/TBK2014.vbproj -nologo -v q >&2
gcc -shared -fPIC -Wall -O2 -o bin/libTBKConnect64.so stubs/native/tbkconnect.c
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a mono bin/SEHost.exe "$@"; fi
exec mono bin/SEHost.exe "$@"
