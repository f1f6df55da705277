#!/usr/bin/env bash
# Starts the scheduler service (built by `dotnet build Dorveno.sln`) with mono-service, with the
# site's folder as BasePath, as the site has it. Stop it with: kill $(cat run/RSScheduler.lock)
set -eu
root="$(cd "$(dirname "$0")/.." && pwd)"
bin="$root/RSScheduler/bin/Debug/net48"
base="$root/MelraVel"
mkdir -p "$base/Data/ScheduledOutput" "$base/Data/Mail" "$base/ReportFolders" "$root/run"
sed -i -E "s#key=\"BasePath\" value=\"[^\"]*\"#key=\"BasePath\" value=\"$base\"#; s#pickupDirectoryLocation=\"[^\"]*\"#pickupDirectoryLocation=\"$base/Data/Mail\"#" "$bin/RSScheduler.exe.config"
export MONO_IOMAP=all
mono-service -d:"$base" -l:"$root/run/RSScheduler.lock" "$bin/RSScheduler.exe"
