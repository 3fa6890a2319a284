#!/usr/bin/env bash
# Builds the program, its stand-ins and the tests, then runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/UniSettle4.Tests.vbproj -nologo -v q -clp:ErrorsOnly
runner=$(find "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48" -name xunit.console.exe | head -n 1)
results=tests/bin/results.xml
rm -f "$results"
MONO_IOMAP=all setsid xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" tests/bin/Debug/net48/UniSettle4.Tests.dll \
    -parallel none -noshadow -xml "$results" &
pid=$!
# Mono's Windows Forms can keep the process alive after the last test: once the results are
# written it gets a few seconds to end, then it is stopped. 30 minutes at most in all.
for _ in $(seq 1800); do
    kill -0 "$pid" 2>/dev/null || break
    if [ -s "$results" ]; then
        sleep 10
        kill -- -"$pid" 2>/dev/null || true
        break
    fi
    sleep 1
done
kill -- -"$pid" 2>/dev/null || true
wait "$pid" 2>/dev/null || true
python3 - "$results" <<'PY'
import sys, xml.etree.ElementTree as E
a = E.parse(sys.argv[1]).getroot().find("assembly")
failed = int(a.get("failed")) + int(a.get("errors"))
print("%s passed, %d failed" % (a.get("passed"), failed))
sys.exit(1 if failed or a.get("passed") == "0" else 0)
PY
