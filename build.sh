#!/usr/bin/env bash
# Builds the three programs, the stand-ins in stubs/ and the tests into out/<project>/.
set -euo pipefail
cd "$(dirname "$0")"
for project in CometEMailClient/src/*.vbproj DropandDragtoClipboard/src/*.vbproj CometRun/src/*.vbproj stubs/*/*.vbproj tests/*.vbproj; do
    [ -f "$project" ] || continue
    dotnet build -nologo -v q -clp:"ErrorsOnly;NoSummary" "$project"
done
