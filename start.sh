#!/bin/sh
# Starts the alert client as a user would on the POS machine: the SQL Server and alert server
# stand-ins with the demo data, the registry entries Windows would already hold, then the program.
# The stand-ins stop when the program ends. State (catalogs, the alert server's data file and its
# records, the browser stand-in's log) is kept in $DEMO_DIR (default .demo) between starts.
here=$(cd "$(dirname "$0")" && pwd)
demo=${DEMO_DIR:-$here/.demo}
bin=$here/src/bin/Debug/net48
export MONO_IOMAP=all PATH="$here/stubs/browser:$PATH" BROWSER_LOG="$demo/browser.log"
mkdir -p "$demo/records"
[ -f "$demo/alertserver.xml" ] || cp "$here/stubs/AlertServer/demo-data.xml" "$demo/alertserver.xml"
demosql=
[ -d "$demo/sql" ] || demosql=$here/stubs/SqlServer/demo.sql
mkdir -p "$demo/sql"
# The product's install path (where localdata.ini lies) and the Run key that AddToStartUp writes.
RPOS7PATH=$bin csharp -e 'var r = Microsoft.Win32.Registry.CurrentUser;
r.CreateSubKey("Software\\Evvevo").SetValue("RPOS7PATH", System.Environment.GetEnvironmentVariable("RPOS7PATH"));
r.CreateSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Run");' || exit 1
mono "$here/stubs/SqlServer/bin/Debug/net48/SqlServer.exe" 14330 "$demo/sql" "$here/src/schema.sql" $demosql > "$demo/sqlserver.log" 2>&1 &
sql=$!
mono "$here/stubs/AlertServer/bin/Debug/net48/AlertServer.exe" 18080 "$demo/alertserver.xml" "$demo/records" > "$demo/alertserver.log" 2>&1 &
alert=$!
trap 'kill $sql $alert 2>/dev/null' EXIT INT TERM
for i in $(seq 1 60); do
  grep -q listening "$demo/sqlserver.log" && grep -q listening "$demo/alertserver.log" && break
  sleep 0.5
done
# Windows names the process after RayMediTACC.exe, and Main counts the copies running under that
# name: the program runs under a copy of mono that bears it.
[ -x "$demo/RayMediTACC" ] || cp "$(readlink -f "$(command -v mono)")" "$demo/RayMediTACC"
cd "$bin" && "$demo/RayMediTACC" RayMediTACC.exe "$@"
