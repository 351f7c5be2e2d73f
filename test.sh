#!/usr/bin/env bash
# Builds every project and runs all tests under Mono with a virtual display (see README).
set -uo pipefail
cd "$(dirname "$0")"
export LANG=de_DE.UTF-8 MONO_IOMAP=all DOTNET_CLI_UI_LANGUAGE=en VSLANG=1033
dotnet build Adressen.slnx -nologo -v q || exit 1
xvfb-run -a dotnet test Adressen.slnx --no-build -nologo -v q
