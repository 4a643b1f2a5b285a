#!/usr/bin/env bash
# Builds the three programs, the stand-ins in stubs/ and the tests into out/<project>/.
set -euo pipefail
cd "$(dirname "$0")"
for project in 00*/src/*.vbproj stubs/*/*.vbproj tests/*.vbproj; do
    [ -f "$project" ] || continue
    dotnet build -nologo -v q -clp:"ErrorsOnly;NoSummary" "$project"
done
