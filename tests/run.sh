#!/usr/bin/env bash
# Builds Dorveno.sln, makes a copy of the site as a new BasePath (with the tests' own sign-on page,
# tests/Site.Tests/TestSignOn.aspx, beside its pages and the tests' assembly in its bin), starts the SQL Server and SMTP stand-ins and the
# site on free loopback ports, points the site's and the test projects' configuration at them, runs
# every test project under Mono (arguments go to the xunit runner, e.g. -class Site.Tests.HomeTests)
# and stops what it started. Last line: "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Dorveno.sln -v q -nologo || exit 1
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"

export DORVENO_TEST_BASE=$(mktemp -d /tmp/dorveno-tests.XXXXXX)
export ODBCINI="$DORVENO_TEST_BASE/odbc.ini"   # the ODBC DSNs the tests write, seen by the site and the tests
run="$DORVENO_TEST_BASE.run"
chmod 755 "$DORVENO_TEST_BASE"   # nginx workers (nobody) keep large request bodies in $run/body
mkdir -m 755 "$run"
cp -r MelraVel/. "$DORVENO_TEST_BASE/" && rm -rf "$DORVENO_TEST_BASE/obj" && cp tests/Site.Tests/TestSignOn.aspx "$DORVENO_TEST_BASE/" && cp tests/Site.Tests/bin/Debug/net48/Site.Tests.dll "$DORVENO_TEST_BASE/bin/"
mkdir -p "$DORVENO_TEST_BASE/ReportFolders/Reports" "$DORVENO_TEST_BASE/logs" "$DORVENO_TEST_BASE/Data/Mail" "$DORVENO_TEST_BASE/Data/ScheduledOutput" "$DORVENO_TEST_BASE/Style"
export DORVENO_TEST_PORT=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])')
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "$DORVENO_TEST_PORT" "$run/Dorveno.db" \
  JalnoNix/Database/Dorveno.sql > "$run/sqlserver.log" 2>&1 &
sqlpid=$!
smtp_port=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])')
dotnet stubs/Smtp/bin/Debug/net10.0/Smtp.dll "$smtp_port" "$DORVENO_TEST_BASE/Data/Mail" > "$run/smtp.log" 2>&1 &
smtppid=$!
trap 'kill $sqlpid $smtppid 2>/dev/null; RUN_DIR="$run" bash site.sh stop' EXIT
for i in $(seq 50); do grep -q listening "$run/sqlserver.log" && break; sleep 0.2; done

sed -i -E "s#127\.0\.0\.1,[0-9]+#127.0.0.1,$DORVENO_TEST_PORT#g; s#key=\"BasePath\" value=\"[^\"]*\"#key=\"BasePath\" value=\"$DORVENO_TEST_BASE\"#; s#pickupDirectoryLocation=\"[^\"]*\"#pickupDirectoryLocation=\"$DORVENO_TEST_BASE/Data/Mail\"#; s#(<network host=\"127.0.0.1\" port=\")[0-9]+#\1$smtp_port#; s#</configuration>#<location path=\"TestSignOn.aspx\"><system.web><authorization><allow users=\"*\" /></authorization></system.web></location></configuration>#" "$DORVENO_TEST_BASE/web.config"
export SITE_PORT=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])')
SITE_DIR="$DORVENO_TEST_BASE" DB_PORT=none RUN_DIR="$run" bash site.sh start > /dev/null

passed=0; failed=0; status=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  sed -i -E "s#127\.0\.0\.1,[0-9]+#127.0.0.1,$DORVENO_TEST_PORT#; s#key=\"BasePath\" value=\"[^\"]*\"#key=\"BasePath\" value=\"$DORVENO_TEST_BASE\"#; s#key=\"SiteUrl\" value=\"[^\"]*\"#key=\"SiteUrl\" value=\"http://127.0.0.1:$SITE_PORT\"#; s#pickupDirectoryLocation=\"[^\"]*\"#pickupDirectoryLocation=\"$DORVENO_TEST_BASE/Data/Mail\"#; s#(<network host=\"127.0.0.1\" port=\")[0-9]+#\1$smtp_port#" "$dll.config"
  # Mono can hang unloading the tests' AppDomain after the last test (its timer thread is aborted mid-sort);
  # such a run prints no summary, so it is made once more.
  for try in 1 2; do
    out=$(timeout 600 mono "$runner" "$dll" -parallel none "$@" 2>&1); rc=$?
    [ $rc -ne 124 ] && break
  done
  echo "$out"
  line=$(echo "$out" | grep -E "Total: [0-9]+" | tail -1)
  if [ -z "$line" ]; then status=1; failed=$((failed + 1)); continue; fi
  num() { echo "$line" | grep -oE "$1: [0-9]+" | grep -oE '[0-9]+' || echo 0; }   # a run of no test prints only Total
  t=$(num Total); e=$(num Errors); f=$(num Failed); s=$(num Skipped)
  passed=$((passed + t - f - s)); failed=$((failed + f + e))
  [ $rc -ne 0 ] && status=1
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ $status -eq 0 ]
