#!/bin/bash
# Builds the solution and runs every test assembly under Mono (and Xvfb where there is no display).
# Ends with the line "N passed, N failed"; exits non-zero on any failure.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Dalriza.sln -nologo -v quiet -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
run=mono
[ -n "${DISPLAY:-}" ] || run="xvfb-run -a mono"
results=$(mktemp -d)
# The tests keep their saved settings (the router's key schemes) apart from the user's.
export XDG_CONFIG_HOME=$(mktemp -d)
status=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
	name=$(basename "$dll" .dll)
	timeout 1200 $run "$runner" "$dll" -noappdomain -parallel none -nologo -xml "$results/$name.xml" || status=1
done
python3 - "$results" <<'PY'
import sys, glob, xml.etree.ElementTree as ET
passed = failed = 0
for f in glob.glob(sys.argv[1] + "/*.xml"):
    for a in ET.parse(f).getroot().iter("assembly"):
        passed += int(a.get("passed", 0))
        failed += int(a.get("failed", 0)) + int(a.get("errors", 0))
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed else 0)
PY
[ $? -eq 0 ] && [ $status -eq 0 ]
