#!/usr/bin/env bash
# Builds the program and its tests, runs the tests under Mono inside Xvfb and prints
# "N passed, N failed". Exits non-zero when a test fails or the build breaks.
set -uo pipefail
cd "$(dirname "$0")/.."
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1 DOTNET_CLI_USE_MSBUILD_SERVER=0 NUGET_CERT_REVOCATION_MODE=offline MONO_IOMAP=all
dotnet build -c Release tests/SalesandInventorySystem.Tests.vbproj -nologo -v q -clp:NoSummary || exit 1
dotnet build -c Release stubs/SqlServer/SqlServerStandIn.vbproj -nologo -v q -clp:NoSummary || exit 1
dotnet build -c Release stubs/LammaService/LammaService.vbproj -nologo -v q -clp:NoSummary || exit 1
dotnet build -c Release stubs/AumetMarketplace/AumetMarketplaceStandIn.vbproj -nologo -v q -clp:NoSummary || exit 1
dotnet build -c Release stubs/DrugCatalogue/DrugCatalogueStandIn.vbproj -nologo -v q -clp:NoSummary || exit 1
dotnet build -c Release stubs/ErpCloud/ErpCloudStandIn.vbproj -nologo -v q -clp:NoSummary || exit 1

# The SQL Server stand-in, on a free loopback port with a fresh data folder; the tests find it
# through SQL_STANDIN_PORT and reach it through the program's own settings.
export SQL_STANDIN_PORT=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])')
sqldata=$(mktemp -d)
dotnet stubs/SqlServer/bin/Release/net10.0/SqlServerStandIn.dll --data "$sqldata" --port "$SQL_STANDIN_PORT" --ssrp-port 0 >"$sqldata/standin.log" 2>&1 &
sqlpid=$!
# A second stand-in on another loopback address, with its own data, is a branch's SQL Server: the
# branch tests reach it through the address the head office stores for the branch.
export SQL_STANDIN_BRANCH_ADDRESS=127.0.0.2
dotnet stubs/SqlServer/bin/Release/net10.0/SqlServerStandIn.dll --data "$sqldata/branch" --address "$SQL_STANDIN_BRANCH_ADDRESS" --port "$SQL_STANDIN_PORT" --ssrp-port 0 >"$sqldata/standin-branch.log" 2>&1 &
branchpid=$!
trap 'kill $sqlpid $branchpid 2>/dev/null; rm -rf "$sqldata"' EXIT
for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$SQL_STANDIN_PORT) 2>/dev/null && (exec 3<>/dev/tcp/$SQL_STANDIN_BRANCH_ADDRESS/$SQL_STANDIN_PORT) 2>/dev/null && break; sleep 0.2; done
# A PDF printer (CUPS with cups-pdf) for the screens that print or preview; its PDFs land in ~/PDF.
if command -v cupsd >/dev/null && ! lpstat -p PDF >/dev/null 2>&1; then
  pgrep -x cupsd >/dev/null || { cupsd -f >/dev/null 2>&1 & cupspid=$!; sleep 1; }
  lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd -E 2>/dev/null && lpadmin -d PDF
fi
# The online services, reached as a user's run reaches them (README, "Stand-ins"). The marketplace
# and the drug catalogue answer at the addresses the program fixes, port 443 of the loopback
# addresses the hosts file gives their names, their certificates trusted in Mono's machine store.
# One pair, on copies of the sample data, serves the runs on this machine at a time: the run that
# finds none starts them, each run holds a shared lock while it runs, and the last one out stops
# them. The ERP cloud platform is this run's own, on a free port of localhost (ERP_CLOUD_PORT),
# trusted in each test class's HOME.
online=/tmp/online-standins
exec 8>>"$online.start" 9>>"$online.users"
flock -x 8; flock -s 9
if ! (exec 3<>/dev/tcp/127.0.0.3/443) 2>/dev/null || ! (exec 3<>/dev/tcp/127.0.0.4/443) 2>/dev/null; then
  rm -rf "$online"; mkdir -p "$online"
  cp stubs/AumetMarketplace/marketplace.json stubs/DrugCatalogue/drugcatalogue.json "$online"/
  nohup dotnet stubs/AumetMarketplace/bin/Release/net10.0/AumetMarketplaceStandIn.dll --data "$online/marketplace.json" --https-address 127.0.0.3 --cert-out "$online/marketplace.pem" \
    --port "$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])')" >"$online/marketplace.log" 2>&1 8>&- 9>&- &
  echo $! >>"$online/pids"
  nohup dotnet stubs/DrugCatalogue/bin/Release/net10.0/DrugCatalogueStandIn.dll --data "$online/drugcatalogue.json" --address 127.0.0.4 --cert-out "$online/drugcatalogue.pem" >"$online/drugcatalogue.log" 2>&1 8>&- 9>&- &
  echo $! >>"$online/pids"
  for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.3/443) 2>/dev/null && (exec 3<>/dev/tcp/127.0.0.4/443) 2>/dev/null && break; sleep 0.2; done
  mkdir -p /usr/share/.mono/new-certs/Trust
  for pem in "$online"/*.pem; do cp "$pem" /usr/share/.mono/new-certs/Trust/"$(openssl x509 -hash -noout -in "$pem")".0; done
fi
flock -u 8
for host in "127.0.0.3 marketplace.aumet.com" "127.0.0.4 drugs.catalog.example"; do
  grep -qx "$host" /etc/hosts || { [ -z "$(tail -c1 /etc/hosts)" ] || echo >>/etc/hosts; echo "$host" >>/etc/hosts; }
done
export ERP_CLOUD_PORT=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])')
cp stubs/ErpCloud/erpcloud.json "$sqldata"/
dotnet stubs/ErpCloud/bin/Release/net10.0/ErpCloudStandIn.dll --data "$sqldata/erpcloud.json" --port "$ERP_CLOUD_PORT" --cert-out "$sqldata/erpcloud.pem" >"$sqldata/erpcloud.log" 2>&1 8>&- 9>&- &
erppid=$!
for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/$ERP_CLOUD_PORT) 2>/dev/null && break; sleep 0.2; done
stop_online() {
  flock -u 9; flock -xn 9 || return 0
  for pid in $(cat "$online/pids" 2>/dev/null); do kill $pid 2>/dev/null && while kill -0 $pid 2>/dev/null; do sleep 0.1; done; done
  rm -f "$online/pids"
}
trap 'kill $sqlpid $branchpid ${cupspid:-} $erppid 2>/dev/null; rm -rf "$sqldata"; stop_online' EXIT
# The runner is copied beside the program so that Application.StartupPath (where the program keeps
# AppSettings.ini) is the test output folder.
bin=tests/bin/Release/net48
cp -u "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* "$bin"/
out="tests/bin/results"; rm -rf "$out"; mkdir -p "$out"
# Each test class runs in its own process, as the program runs one process per database: the
# program keeps per-process caches (schema already prepared, the working connection).
if [ $# -gt 0 ]; then
  runs=("all")
else
  runs=($(grep -ho '^Public Class [A-Za-z0-9_]*Tests\b' tests/*.vb | awk '{print $3}' | sort -u))
fi
rc=0 missing=0
for c in "${runs[@]}"; do
  if [ "$c" = all ]; then filter=("$@"); else filter=(-class "Sales_and_Inventory_System.Tests.$c"); fi
  # Each process starts as a fresh install: no settings files beside the program, a new profile.
  rm -rf "$bin"/*.ini "$bin"/SQLSettings.dat "$bin"/*.log "$bin"/PerfLogs; HOME_FOR_TESTS="$(mktemp -d)"
  mkdir -p "$HOME_FOR_TESTS/.config/.mono/new-certs/Trust"
  cp "$sqldata/erpcloud.pem" "$HOME_FOR_TESTS/.config/.mono/new-certs/Trust/$(openssl x509 -hash -noout -in "$sqldata/erpcloud.pem").0"
  # timeout's own child is the test process, so one that hangs is ended; neither holds this run's
  # lock on the online stand-ins.
  HOME="$HOME_FOR_TESTS" xvfb-run -a -s "-screen 0 1280x1024x24" \
    timeout 900 mono "$bin/xunit.console.exe" "$bin/SalesandInventorySystem.Tests.dll" -noshadow -parallel none -xml "$out/$c.xml" "${filter[@]}" 8>&- 9>&- || rc=1
  [ -f "$out/$c.xml" ] || { echo "$c: no test results"; rc=1; missing=$((missing + 1)); }
done
attrs=$(cat "$out"/*.xml 2>/dev/null | grep -o '<assembly [^>]*>')
num() { echo "$attrs" | grep -o " $1=\"[0-9]*\"" | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}'; }
echo "$(num passed) passed, $(( $(num failed) + $(num errors) + missing )) failed"
exit $rc
