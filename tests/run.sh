#!/bin/sh
# Builds both programs, the stand-ins and the tests, and runs the tests under Mono and Xvfb,
# with the user's options and registry kept in a fresh home folder.
set -e
cd "$(dirname "$0")/.."
dotnet build gAttach.slnx
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
out=$(mktemp)
HOME=$(mktemp -d) xvfb-run -a mono "$runner" tests/bin/gAttach.Tests.dll > "$out" || status=$?
cat "$out"
# The closing line in the plain form: "N passed, N failed"
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' "$out" |
    { read total errors failed; echo "tests: $((total - errors - failed)) passed, $((errors + failed)) failed"; }
exit ${status:-0}
