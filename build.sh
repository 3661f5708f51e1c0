#!/usr/bin/env bash
# Builds the program, the stand-ins under stubs/ and the tests, then runs the tests under Mono.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build MultiBaseCS.slnx -nologo -v:q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
log=$(mktemp)
set +e
# The tests keep their settings, options, registry and temporary files in a home of their own
# (Mono's file dialogs open in the temporary folder; a crowded /tmp can exhaust the X server).
home=$(mktemp -d)
mkdir -p "$home/tmp"
HOME="$home" XDG_CONFIG_HOME="$home/.config" TMPDIR="$home/tmp" timeout 1200 xvfb-run -a mono "$runner" tests/MultiBaseCS.Tests/bin/Debug/net48/MultiBaseCS.Tests.dll -noshadow | tee "$log"
rc=${PIPESTATUS[0]}
rm -rf "$home"
set -e
summary=$(grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+" "$log" | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$summary"); errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$summary")
failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$summary"); skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$summary")
echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"
exit $rc
