#!/usr/bin/env bash
# Builds the add-in, the stand-ins and the tests into bin/, then runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/galbedor.Tests/galbedor.Tests.vbproj -nologo -v q
gcc -shared -fPIC -Wall -O2 -o bin/libTBKConnect64.so stubs/native/tbkconnect.c
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
cp "$packages/xunit.runner.console/2.9.3/tools/net472/"* bin/
# The tests get a home of their own: Mono's registry and the user profile the add-in searches.
export HOME=$(mktemp -d) MONO_IOMAP=all LC_ALL=C.UTF-8
set +e
xvfb-run -a mono bin/xunit.console.exe bin/galbedor.Tests.dll -noappdomain | tee "$HOME/xunit.log"
status=${PIPESTATUS[0]}
set -e
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$HOME/xunit.log" |
  while read -r total errors failed skipped; do
    echo "$((total - errors - failed - skipped)) passed, $((errors + failed)) failed, $skipped skipped"
  done
exit "$status"
