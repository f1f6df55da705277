#!/usr/bin/env bash
# Builds Dorveno.sln, starts the SQL Server stand-in on a free loopback port with a new database and a
# new BasePath, points the test projects' configuration at them, runs every test project under Mono
# and stops the stand-in by its process id. Last line: "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Dorveno.sln -v q -nologo || exit 1
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"

export DORVENO_TEST_BASE=$(mktemp -d /tmp/dorveno-tests.XXXXXX)
chmod 755 "$DORVENO_TEST_BASE"   # nginx workers (nobody) keep large request bodies in run/body
mkdir -p "$DORVENO_TEST_BASE/Data" "$DORVENO_TEST_BASE/ReportFolders/Reports" "$DORVENO_TEST_BASE/logs"
cp Data/Dorveno.config "$DORVENO_TEST_BASE/Data/"
export DORVENO_TEST_PORT=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])')
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "$DORVENO_TEST_PORT" "$DORVENO_TEST_BASE/Data/Dorveno.db" \
  010_JalnoNix/src/Database/Dorveno.sql > "$DORVENO_TEST_BASE/sqlserver.log" 2>&1 &
sqlpid=$!
smtp_port=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])')
dotnet stubs/Smtp/bin/Debug/net10.0/Smtp.dll "$smtp_port" "$DORVENO_TEST_BASE/Data/Mail" > "$DORVENO_TEST_BASE/smtp.log" 2>&1 &
smtppid=$!
trap 'kill $sqlpid $smtppid 2>/dev/null; RUN_DIR="$DORVENO_TEST_BASE/run" bash site.sh stop' EXIT
for i in $(seq 50); do grep -q listening "$DORVENO_TEST_BASE/sqlserver.log" && break; sleep 0.2; done

# The site's tests run a copy of the site on the test database and BasePath, with the tests'
# own sign-on page (tests/Site.Tests/TestSignOn.aspx) beside its pages.
site="$DORVENO_TEST_BASE/site"
cp -r 013_MelraVel/src "$site" && rm -rf "$site/obj" && cp tests/Site.Tests/TestSignOn.aspx "$site/"
mkdir -p "$DORVENO_TEST_BASE/Data/Mail" "$DORVENO_TEST_BASE/Data/ScheduledOutput" "$DORVENO_TEST_BASE/Style"
sed -i -E "s#127\.0\.0\.1,[0-9]+#127.0.0.1,$DORVENO_TEST_PORT#g; s#key=\"BasePath\" value=\"[^\"]*\"#key=\"BasePath\" value=\"$DORVENO_TEST_BASE\"#; s#pickupDirectoryLocation=\"[^\"]*\"#pickupDirectoryLocation=\"$DORVENO_TEST_BASE/Data/Mail\"#; s#(<network host=\"127.0.0.1\" port=\")[0-9]+#\1$smtp_port#; s#</configuration>#<location path=\"TestSignOn.aspx\"><system.web><authorization><allow users=\"*\" /></authorization></system.web></location></configuration>#" "$site/web.config"
export SITE_PORT=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])')
SITE_DIR="$site" DB_PORT=none RUN_DIR="$DORVENO_TEST_BASE/run" bash site.sh start > /dev/null

passed=0; failed=0; status=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  sed -i -E "s#127\.0\.0\.1,[0-9]+#127.0.0.1,$DORVENO_TEST_PORT#; s#key=\"BasePath\" value=\"[^\"]*\"#key=\"BasePath\" value=\"$DORVENO_TEST_BASE\"#; s#key=\"SiteUrl\" value=\"[^\"]*\"#key=\"SiteUrl\" value=\"http://127.0.0.1:$SITE_PORT\"#; s#pickupDirectoryLocation=\"[^\"]*\"#pickupDirectoryLocation=\"$DORVENO_TEST_BASE/Data/Mail\"#; s#(<network host=\"127.0.0.1\" port=\")[0-9]+#\1$smtp_port#" "$dll.config"
  out=$(timeout 1800 mono "$runner" "$dll" -parallel none 2>&1); rc=$?
  echo "$out"
  line=$(echo "$out" | grep -E "Total: [0-9]+" | tail -1)
  if [ -z "$line" ]; then status=1; failed=$((failed + 1)); continue; fi
  t=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/'); e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/'); s=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + t - f - s)); failed=$((failed + f + e))
  [ $rc -ne 0 ] && status=1
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ $status -eq 0 ]
