#!/usr/bin/env bash
# Builds every part that is in the build (Parts.sln) and the test project, then runs the tests
# with xunit's console runner under Mono on a virtual X display.
set -e -o pipefail
cd "$(dirname "$0")"
dotnet build Parts.sln -nologo -v q -clp:ErrorsOnly
dotnet build tests/Tests.vbproj -nologo -v q -clp:ErrorsOnly
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
# The tests run the program's own code, which keeps its settings (the recent list among them) in the
# folder below, as the program does: it is put back as it was before the run.
settings="/usr/share/Easy audio mixer 2"
kept=$(mktemp -d)
[ -d "$settings" ] && cp -a "$settings" "$kept/"
set +e
MONO_IOMAP=all timeout -k 10 1800 xvfb-run -a mono "$runner" tests/bin/Tests.dll -noappdomain -noshadow -parallel none 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
rm -rf "$settings"
[ -d "$kept/Easy audio mixer 2" ] && cp -a "$kept/Easy audio mixer 2" "$settings"
rm -rf "$kept"
set -e
summary=$(grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+" "$log" | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$summary")
failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$summary")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$summary")
skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$summary")
rm -f "$log"
echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"
exit $rc
