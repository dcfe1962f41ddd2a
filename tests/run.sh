#!/usr/bin/env bash
# Builds the library, the stand-ins, the example and the tests, then runs the tests under Mono.
# Needs a display (Xvfb) and the database of src/schema.sql (see README).
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build example/LabReport2Example.vbproj -nologo -v q
dotnet build tests/LabReport2.Tests/LabReport2.Tests.vbproj -nologo -v q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
set +e
mono "$runner" tests/LabReport2.Tests/bin/Debug/net48/LabReport2.Tests.dll -noshadow -noappdomain | tee /tmp/labreport2-tests.log
code=${PIPESTATUS[0]}
set -e
# the closing line: "N passed, N failed"
grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' /tmp/labreport2-tests.log |
  awk -F'[:,] *' '{ printf "xunit: %d passed, %d failed, %d skipped\n", $2-$4-$6-$8, $4+$6, $8 }'
exit "$code"
