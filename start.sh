#!/usr/bin/env bash
# Starts the program here: builds it, starts the SQL Server stand-in (stubs/SqlServer) when
# nothing answers on its port, writes the settings a run needs beside the exe and in the
# licence state, and runs the exe with Mono (inside xvfb-run when there is no display).
#   SQL_PORT   stand-in port (default 1433)
#   SQL_DATA   stand-in data folder (default ~/.local/share/TorreVel/sqldata)
set -euo pipefail
cd "$(dirname "$0")"
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1 DOTNET_CLI_USE_MSBUILD_SERVER=0 NUGET_CERT_REVOCATION_MODE=offline MONO_IOMAP=all
port="${SQL_PORT:-1433}"
data="${SQL_DATA:-$HOME/.local/share/TorreVel/sqldata}"
bin=src/bin/Release/net48
dotnet build -c Release src/SalesandInventorySystem.vbproj -nologo -v q -clp:NoSummary
dotnet build -c Release stubs/SqlServer/SqlServerStandIn.vbproj -nologo -v q -clp:NoSummary

if ! (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null; then
  mkdir -p "$data"
  nohup dotnet stubs/SqlServer/bin/Release/net10.0/SqlServerStandIn.dll --data "$data" --port "$port" >"$data/standin.log" 2>&1 &
  for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
fi

# The working database: AppSettings.ini beside the exe, [Database] ConnectionString (SQL login).
connection="Data Source=127.0.0.1,$port;Initial Catalog=INV_DB;User ID=sa;Password=standin;MultipleActiveResultSets=True"
if [ -f "$bin/AppSettings.ini" ] && grep -q '^ConnectionString=' "$bin/AppSettings.ini"; then
  sed -i "s|^ConnectionString=.*|ConnectionString=$connection|" "$bin/AppSettings.ini"
else
  printf '[Database]\nConnectionString=%s\n' "$connection" >>"$bin/AppSettings.ini"
fi

# The licence server: the LicenseServerUrl setting of the licence state points at this machine.
state="${XDG_DATA_HOME:-$HOME/.local/share}/TorreVel/Licensing/license.state.json"
mkdir -p "$(dirname "$state")"
if [ -f "$state" ] && grep -q '"LicenseServerUrl"' "$state"; then
  sed -i 's|"LicenseServerUrl": *"[^"]*"|"LicenseServerUrl": "https://127.0.0.1:9"|' "$state"
else
  printf '{"LicenseServerUrl": "https://127.0.0.1:9"}\n' >"$state"
fi

if [ -n "${DISPLAY:-}" ]; then
  exec mono "$bin/SalesandInventorySystem.exe" "$@"
else
  exec xvfb-run -a -s "-screen 0 1280x1024x24" mono "$bin/SalesandInventorySystem.exe" "$@"
fi
