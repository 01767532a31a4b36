#!/usr/bin/env bash
# Builds the suite and runs both test projects under Mono and Xvfb; prints "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Enterprise.slnx -nologo -v q -clp:ErrorsOnly || exit 1
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
out=$(mktemp -d)
rc=0
for t in tests/VBTests/bin/Debug/VBTests.dll tests/CSTests/bin/Debug/CSTests.dll; do
  xvfb-run -a mono "$runner" "$t" -nologo -noappdomain -parallel none -xml "$out/$(basename "$t").xml" || rc=1
done
python3 - "$out" <<'PY'
import sys, glob, xml.etree.ElementTree as ET
p = f = 0
for x in glob.glob(sys.argv[1] + "/*.xml"):
    for a in ET.parse(x).getroot().iter("assembly"):
        p += int(a.get("passed", 0)); f += int(a.get("failed", 0)) + int(a.get("errors", 0))
print(f"{p} passed, {f} failed")
PY
exit $rc
