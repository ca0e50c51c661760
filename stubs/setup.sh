#!/bin/sh
# Setup after the build: puts the SetupManager stand-ins (stubs/SetupManager) where the code looks
# and makes the sample ZalvaRa.db in the data folder from
# JALRAREN.ZipStream.DataClient/data/ZalvaRa.sql through FeedManager.
# Usage: stubs/setup.sh [configuration, default Debug]
set -e
repo=$(cd "$(dirname "$0")/.." && pwd)
stand=$repo/stubs/SetupManager
data=/usr/share/JALRARENTechnologies/ZalvaRa   # CommonApplicationData is /usr/share under Mono
mkdir -p "$data/DataService" /ZalvaRa          # ProgramFiles is "" under Mono
install -m 755 "$stand/opened.sh" "$data/DataExamples.xlsx"
install -m 755 "$stand/opened.sh" "$data/Welcome.xlsx"
install -m 755 "$stand/opened.sh" /ZalvaRa/RegisterUser_ZalvaRa.bat
install -m 755 "$stand/opened.sh" /ZalvaRa/UnregisterUser_ZalvaRa.bat
install -m 755 "$stand/JALRAREN.ZipStream.DataService.exe" "$data/"
install -m 755 "$(command -v sleep)" "$data/DataService/JALRAREN.ZipStream.DataService.exe"
cd "$repo/JALRAREN.ZipStream.DataClient/bin/${1:-Debug}/net48"
MONO_IOMAP=all ZALVARA_SQL="$repo/JALRAREN.ZipStream.DataClient/data/ZalvaRa.sql" \
  csharp -r:System.Data -r:JALRAREN.ZipStream.DataClient.dll "$repo/JALRAREN.ZipStream.DataClient/data/setup.csx"
