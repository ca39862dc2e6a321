#!/usr/bin/env bash
# The project's one test command: restores and builds Enterprise.sln (every part that compiles and
# every test project), runs each test assembly under Mono with the xunit console runner on the
# stand-in desktop (stubs/desktop/run: Xvfb with a window manager), and ends with the line
# "N passed, N failed". Exits non-zero when the build fails, a test fails, or no test ran.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
# A registry of the run's own, so tests neither read nor change this machine's.
export MONO_REGISTRY_PATH="$(mktemp -d)"
# The native stand-ins in stubs/native are built by the solution (stubs/native/native.proj).
if ! dotnet build Enterprise.sln -nologo -v:q -clp:ErrorsOnly; then
  echo "build failed"; echo "0 passed, 0 failed"; exit 1
fi
runner=$(ls "$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')"xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
rm -f tests/results-*.xml
status=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  name=$(basename "$dll" .dll)
  echo "== $name"
  timeout 1800 stubs/desktop/run mono "$runner" "$dll" -noshadow -parallel none -xml "tests/results-$name.xml" || status=1
done
python3 - <<'PY' "$status"
import glob, sys, xml.etree.ElementTree as ET
passed = failed = 0
for f in glob.glob("tests/results-*.xml"):
    for a in ET.parse(f).getroot().iter("assembly"):
        passed += int(a.get("passed", 0)); failed += int(a.get("failed", 0)) + int(a.get("errors", 0))
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed or not passed or sys.argv[1] != "0" else 0)
PY
