#!/usr/bin/env bash
# Builds everything, starts the servers the tests need (PostgreSQL and the SQL Server stand-in
# from stubs/, with the ERP databases created on first use) and runs the tests under Mono in Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build JKImportTowarow.slnx -nologo -v q
stubs/SqlServer/servers.sh start
stubs/SqlServer/servers.sh company CDN_Firma_Druga "Firma Druga"
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48)
rc=0
rm -f /tmp/jk_testy.xml
xvfb-run -a -s "-screen 0 1600x900x24" mono "$runner/xunit.console.exe" tests/bin/Debug/net48/JKImportTowarow.Tests.dll -parallel none -xml /tmp/jk_testy.xml "$@" || rc=$?
# The closing line counts the tests: "N passed, N failed".
if [ -f /tmp/jk_testy.xml ]; then
    grep -o '<assembly [^>]*' /tmp/jk_testy.xml | sed -E 's/.* passed="([0-9]+)" failed="([0-9]+)".*/\1 passed, \2 failed/'
fi
exit $rc
