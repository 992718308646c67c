#!/usr/bin/env bash
# Builds the launcher, makes the sample workstation in ./ukazka (registry, data, add-in bank,
# MSACCESS.EXE's stand-in) and starts the launcher on it. Arguments go to the launcher (any
# argument shows the test options). Without a display it runs under Xvfb.
set -e
cd "$(dirname "$0")"
dotnet build src/Variostart.vbproj -v q -nologo
dotnet build stubs/Ukazka/Ukazka.vbproj -v q -nologo
export MONO_REGISTRY_PATH="$PWD/ukazka/registry" HOME="$PWD/ukazka/home" MONO_IOMAP=all PATH="$PWD/stubs:$PATH"
mono stubs/Ukazka/bin/Debug/net48/Ukazka.exe ukazka/Vario_11
if [ -n "$DISPLAY" ]; then mono src/bin/Debug/net48/Vario_start.exe "$@"; else xvfb-run -a mono src/bin/Debug/net48/Vario_start.exe "$@"; fi
