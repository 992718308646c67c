#!/usr/bin/env bash
# Builds the launcher and its tests and runs them under Mono (under Xvfb when there is no display),
# on a registry and home of their own; prints "N passed, N failed".
set -e
cd "$(dirname "$0")"
dotnet build Vario_start.Tests.vbproj -v q -nologo
konzole="${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
prostredi=$(mktemp -d)
export MONO_REGISTRY_PATH="$prostredi/registry" HOME="$prostredi/home" MONO_IOMAP=all PATH="$PWD/../stubs:$PATH"
spust() { if [ -n "$DISPLAY" ]; then "$@"; else xvfb-run -a "$@"; fi; }
spust mono "$konzole" bin/Debug/net48/Vario_start.Tests.dll --inprocess --result="$prostredi/vysledky.xml" "$@" || true
python3 - "$prostredi/vysledky.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
run = ET.parse(sys.argv[1]).getroot()
print(f"{run.get('passed')} passed, {int(run.get('failed')) + int(run.get('inconclusive', 0))} failed")
sys.exit(0 if run.get('failed') == '0' and int(run.get('passed')) > 0 else 1)
PY
