#!/usr/bin/env bash
# Installs what the machine lacks (Debian's mono-devel and xvfb, as root), builds the program,
# the coredll stand-in and the tests, and runs the tests under Mono on a virtual display.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel xvfb
fi
dotnet build tests/PItoMem.Tests.vbproj -c Release
for dir in src/bin/Release/net48 tests/bin/Release/net48; do
  gcc -shared -fPIC -o "$dir/libcoredll.so" stubs/coredll.c
done
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
log=$(mktemp)
status=0
(cd tests/bin/Release/net48 && MONO_IOMAP=all xvfb-run -a mono "$runner" PItoMem.Tests.dll -noshadow) | tee "$log" || status=$?
# One closing line that any reader of the output understands.
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' "$log" |
  { read -r total errors failed && echo "$((total - failed)) passed, $((failed + errors)) failed"; }
rm -f "$log"
exit "$status"
