#!/usr/bin/env bash
# The test command: installs what is needed (Debian packages, NuGet restore), builds both programs,
# the stand-ins and the tests, starts the stand-ins and a display, and runs the xunit tests under Mono.
set -eo pipefail
source "$(dirname "$0")/env.sh"
build
start_standins
trap '[ ${#STARTED[@]} -eq 0 ] || kill "${STARTED[@]}" 2>/dev/null' EXIT
# The runner is copied beside the tests so that Application.StartupPath is the tests' own folder.
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* "$ROOT/tests/bin/"
cd "$ROOT/tests/bin"
rm -f "$RUN/results.xml"
# The outcome is read from the runner's results: on Mono the runner's own exit code can be 255 after
# the tests, when an exit handler of Microsoft.Data.SqlClient (loaded by SMO) calls into Windows.
mono xunit.console.exe Tests.dll -parallel none -noappdomain -xml "$RUN/results.xml" || true
python3 - "$RUN/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find('assembly')
failed = int(a.get('failed')) + int(a.get('errors', 0))
print(f"Tests: {a.get('passed')} passed, {failed} failed, {a.get('skipped')} skipped")
sys.exit(1 if failed or int(a.get('total')) == 0 else 0)
PY
