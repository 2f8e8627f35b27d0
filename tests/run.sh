#!/usr/bin/env bash
# Builds the plug-in, the host stand-ins, the example and the tests, starts the private PostgreSQL and runs the
# xunit tests under Mono on Xvfb. Prints "N passed, N failed" at the end.
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build tests/GarlaRen.Tests.vbproj -nologo -v q -clp:ErrorsOnly || exit 1
if [ -d example ]; then dotnet build example -nologo -v q -clp:ErrorsOnly || exit 1; fi
bash stubs/sqlserver/start.sh || exit 1
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
out=tests/results
mkdir -p "$out"
rm -f "$out/results.xml" "$out/results.xml.ok"
run_tests() {
  timeout 1200 xvfb-run -a mono "$runner" tests/bin/Debug/net48/GarlaRen.Tests.dll -parallel none -noshadow -noappdomain -xml "$out/results.xml" "$@" | tee "$out/console.txt"
}
run_tests "$@"
# Mono's native side (libgdiplus) now and then aborts the whole run; then it runs once more.
[ -f "$out/results.xml" ] || { echo "The test run ended without results; running it again."; run_tests "$@"; }
python3 - "$out/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
try:
    r = ET.parse(sys.argv[1]).getroot()
    total = sum(int(a.get("total", 0)) for a in r.iter("assembly"))
    failed = sum(int(a.get("failed", 0)) + int(a.get("errors", 0)) for a in r.iter("assembly"))
    skipped = sum(int(a.get("skipped", 0)) for a in r.iter("assembly"))
    print(f"{total - failed - skipped} passed, {failed} failed")
    open(sys.argv[1] + ".ok", "w").write("ok" if failed == 0 and total > 0 else "")
except Exception:
    print("0 passed, 1 failed")
PY
# Mono may stumble while shutting the runner down after the results are written: the results file decides.
[ "$(cat "$out/results.xml.ok" 2>/dev/null)" = ok ]
