#!/usr/bin/env bash
# Starts the scheduler service (built by `dotnet build Dorveno.sln`) with mono-service, with the
# repository root as BasePath. Stop it with: kill $(cat Data/RSScheduler.lock)
set -eu
root="$(cd "$(dirname "$0")/.." && pwd)"
bin="$root/012_RSSchedulerDorvenoScheduler/src/bin/Debug/net48"
mkdir -p "$root/Data/ScheduledOutput" "$root/Data/Mail" "$root/ReportFolders"
sed -i -E "s#key=\"BasePath\" value=\"[^\"]*\"#key=\"BasePath\" value=\"$root\"#; s#pickupDirectoryLocation=\"[^\"]*\"#pickupDirectoryLocation=\"$root/Data/Mail\"#" "$bin/RSScheduler.exe.config"
export MONO_IOMAP=all
mono-service -d:"$root" -l:"$root/Data/RSScheduler.lock" "$bin/RSScheduler.exe"
