#!/usr/bin/env bash
# Builds every project and runs all tests under Mono; prints "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
dotnet build OBTSReport.sln -nologo -v q || exit 1
export MONO_IOMAP=all
db=$(mktemp -u /tmp/obts-test-XXXXXX.db)
server=$(stubs/SqlServer/start 14331 "$db") || { echo "the SQL Server stand-in did not start"; exit 1; }
trap 'kill $server; rm -f "$db"' EXIT
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
mono "$runner" tests/OBTSReport.Tests/bin/Debug/net48/OBTSReport.Tests.dll tests/ImageManipulation.Tests/bin/Debug/net48/ImageManipulation.Tests.dll -xml TestResults.xml
rc=$?
python3 - <<'PY'
import xml.etree.ElementTree as ET
a = ET.parse("TestResults.xml").getroot().findall("assembly")
p = sum(int(x.get("passed")) for x in a); f = sum(int(x.get("failed")) + int(x.get("errors", 0)) for x in a)
print(f"{p} passed, {f} failed")
PY
exit $rc
