#!/usr/bin/env bash
# Builds every project that compiles so far into install/ and runs all xunit tests under mono and Xvfb.
# Ends with one line "N passed, N failed"; exits non-zero when a build or a test fails.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all PATH="$PWD/stubs/vbnc:$PATH"
projects=(
  GH_IO/GH_IO.vbproj
  Grasshopper/Grasshopper.vbproj
  stubs/CadHost/CadHost.csproj
  CurveComponents/CurveComponents.csproj
  VectorComponents/VectorComponents.vbproj
  MathComponents/MathComponents.vbproj
  SurfaceComponents/SurfaceComponents.vbproj
  XformComponents/XformComponents.csproj
)
tests=(tests/*/*.??proj)
for p in "${projects[@]}" "${tests[@]}"; do
  dotnet build "$p" -v q -nologo -clp:NoSummary
done
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
dlls=()
for t in "${tests[@]}"; do
  dlls+=("$(dirname "$t")/bin/Debug/$(basename "${t%.*}").dll")
done
if [ ${#dlls[@]} -eq 0 ]; then echo "0 passed, 0 failed"; exit 0; fi
rm -f TestResults.xml
status=0
timeout 2400 xvfb-run -a -n $((100 + RANDOM % 800)) mono "$runner" "${dlls[@]}" -xml TestResults.xml -noshadow -parallel none || status=$?
python3 - <<'PY'
import xml.etree.ElementTree as ET
r = ET.parse("TestResults.xml").getroot()
t = sum(int(a.get("total")) for a in r.iter("assembly"))
f = sum(int(a.get("failed")) + int(a.get("errors", 0)) for a in r.iter("assembly"))
s = sum(int(a.get("skipped")) for a in r.iter("assembly"))
print(f"{t - f - s} passed, {f} failed" + (f", {s} skipped" if s else ""))
PY
exit $status
