#!/usr/bin/env bash
# Builds everything and runs all tests under Mono, in Xvfb when there is no display. The stand-ins
# must be installed first (bash stubs/install.sh).
set -euo pipefail
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a -s "-screen 0 1280x1024x24" bash "$0" "$@"; fi
top=$(cd "$(dirname "$0")/.." && pwd)
cd "$top"
dotnet build ArchiviazioneDocumentale.slnx -nologo -v q -clp:ErrorsOnly
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
export MONO_IOMAP=all PATH="$top/stubs/xdg:$PATH" HOME=$(mktemp -d) XDG_OPEN_LOG=$(mktemp)
set +e
mono "$runner" tests/bin/Debug/net48/Tests.dll -noshadow -parallel none "$@" | tee /tmp/xunit.out
rc=${PIPESTATUS[0]}
# the closing line: N passed, N failed
awk '/Total: [0-9]+/ { gsub(",", ""); for (i = 1; i <= NF; i++) { if ($i == "Total:") t = $(i+1); if ($i == "Failed:") f = $(i+1); if ($i == "Errors:") e = $(i+1) } }
     END { print t - f - e " passed, " f + e " failed" }' /tmp/xunit.out
exit $rc
