#!/usr/bin/env bash
# Builds part 002 (src, example, tests) and runs its tests under Mono in Xvfb; mono, xvfb-run and the
# .NET SDK come from the root test.sh.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build example/VisualStudioExample.csproj -nologo -v q -clp:ErrorsOnly
dotnet build tests/DevExpress.XtraReports.Design.Tests.csproj -nologo -v q -clp:ErrorsOnly
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
xvfb-run -a mono "$runner" tests/bin/Debug/net48/DevExpress.XtraReports.Design.Tests.dll -parallel none -noshadow
