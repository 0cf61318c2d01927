#!/usr/bin/env bash
# Builds both parts and the tests, then runs the tests with the xunit console runner under mono.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/LanveNo.Tests/LanveNo.Tests.vbproj
cd tests/LanveNo.Tests/bin/Debug/net48
mono xunit.console.exe LanveNo.Tests.dll -noshadow
