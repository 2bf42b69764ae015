#!/usr/bin/env bash
# Builds the program and its tests, runs the tests under Mono inside Xvfb and prints
# "N passed, N failed". Exits non-zero when a test fails or the build breaks.
set -uo pipefail
cd "$(dirname "$0")/.."
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1 DOTNET_CLI_USE_MSBUILD_SERVER=0 NUGET_CERT_REVOCATION_MODE=offline MONO_IOMAP=all
dotnet build -c Release tests/SalesandInventorySystem.Tests.vbproj -nologo -v q -clp:NoSummary || exit 1
dotnet build -c Release stubs/SqlServer/SqlServerStandIn.vbproj -nologo -v q -clp:NoSummary || exit 1
dotnet build -c Release stubs/LammaService/LammaService.vbproj -nologo -v q -clp:NoSummary || exit 1

# The SQL Server stand-in, on a free loopback port with a fresh data folder; the tests find it
# through SQL_STANDIN_PORT and reach it through the program's own settings.
export SQL_STANDIN_PORT=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])')
sqldata=$(mktemp -d)
dotnet stubs/SqlServer/bin/Release/net10.0/SqlServerStandIn.dll --data "$sqldata" --port "$SQL_STANDIN_PORT" --ssrp-port 0 >"$sqldata/standin.log" 2>&1 &
sqlpid=$!
trap 'kill $sqlpid 2>/dev/null; rm -rf "$sqldata"' EXIT
for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$SQL_STANDIN_PORT) 2>/dev/null && break; sleep 0.2; done
# A PDF printer (CUPS with cups-pdf) for the screens that print or preview; its PDFs land in ~/PDF.
if command -v cupsd >/dev/null && ! lpstat -p PDF >/dev/null 2>&1; then
  pgrep -x cupsd >/dev/null || { cupsd -f >/dev/null 2>&1 & cupspid=$!; sleep 1; }
  lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd -E 2>/dev/null && lpadmin -d PDF
fi
trap 'kill $sqlpid ${cupspid:-} 2>/dev/null; rm -rf "$sqldata"' EXIT
# The runner is copied beside the program so that Application.StartupPath (where the program keeps
# AppSettings.ini) is the test output folder.
bin=tests/bin/Release/net48
cp -u "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* "$bin"/
out="tests/bin/results"; mkdir -p "$out"; rm -f "$out/xunit.xml"
export HOME_FOR_TESTS="$(mktemp -d)"
HOME="$HOME_FOR_TESTS" xvfb-run -a -s "-screen 0 1280x1024x24" \
  mono "$bin/xunit.console.exe" "$bin/SalesandInventorySystem.Tests.dll" -noshadow -parallel none -xml "$out/xunit.xml" "$@"
rc=$?
[ -f "$out/xunit.xml" ] || { echo "0 passed, 1 failed (no test results)"; exit 1; }
attrs=$(grep -o '<assembly [^>]*>' "$out/xunit.xml")
num() { echo "$attrs" | grep -o " $1=\"[0-9]*\"" | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}'; }
echo "$(num passed) passed, $(( $(num failed) + $(num errors) )) failed"
exit $rc
