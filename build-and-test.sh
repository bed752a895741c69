#!/usr/bin/env bash
# Installs what the programs need on Debian, builds every project and runs the tests under Mono
# in Xvfb, with a scratch Mono registry.
set -euo pipefail
cd "$(dirname "$0")"
export DEBIAN_FRONTEND=noninteractive
apt-get update
apt-get install -y mono-complete xvfb xdotool
dotnet build tests/Tests.vbproj
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
registry=$(mktemp -d)
MONO_IOMAP=all MONO_REGISTRY_PATH="$registry" xvfb-run -a \
    mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll -noshadow
