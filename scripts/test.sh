#!/usr/bin/env bash
# Installs what is missing, builds the program, its stand-ins and tests, and runs all tests
# under Mono and Xvfb, with a settings store of their own.
source "$(dirname "${BASH_SOURCE[0]}")/common.sh"
install_missing
build
start_database
trap stop_database EXIT
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
export HOME="$WORK/home"
rm -rf "$HOME" && mkdir -p "$HOME"
status=0
xvfb-run -a mono "$RUNNER" "$ROOT/tests/JKRALMEBEX2OPTOffline.Tests/bin/Release/net48/JKRALMEBEX2OPTOffline.Tests.dll" \
  -noshadow -noappdomain -parallel none -xml "$WORK/wyniki.xml" || status=$?
python3 - "$WORK/wyniki.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find("assembly")
total, failed, skipped = int(a.get("total")), int(a.get("failed")) + int(a.get("errors")), int(a.get("skipped"))
print(f"{total - failed - skipped} passed, {failed} failed, {skipped} skipped")
PY
exit $status
