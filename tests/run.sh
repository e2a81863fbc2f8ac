#!/usr/bin/env bash
# Builds Infedit, its stand-ins and the tests, then runs every test under Xvfb.
# The xunit console runner is copied next to the tests, so the program's Application.StartupPath
# (where it keeps TsaList.txt, RomFormat.txt and its arranger files) is the tests' own folder.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/Infedit.Tests -c Release -nologo -v q
out=tests/Infedit.Tests/bin/Release/net48
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
cp "$packages"/xunit.runner.console/2.9.3/tools/net472/* "$out"/
cd "$out"
xvfb-run -a mono xunit.console.exe Infedit.Tests.dll -parallel none
