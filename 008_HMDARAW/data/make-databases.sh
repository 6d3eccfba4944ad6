#!/bin/bash
# Makes the program's SQLite databases (.sdf) in folder $1 from the schema and data files here:
# the master <AppName>RAW<yy>.sdf with the state rows, one disk database per region
# <AppName>RAW<yy>_<n>/<AppName>RAW<yy>_<n>.sdf holding lar_data_<state> for each state of
# region n, and the snapshot template temp_snapshot.sdf. Extra SQL files (rows of your own for
# the master) may follow the folder; they run on the master before the disks are made.
# Usage: make-databases.sh DIR [master-data.sql ...]   (AppName HMDA, year 2012)
# With APPNAME=PMIC the master is DIR/PMICRAW12/PMICRAW12.sdf and holds the lar_data_<state>
# tables itself (PMIC has no disk databases) and every state in region 1, as CDCount 1 needs;
# all extra files run on it.
set -e
here="$(cd "$(dirname "$0")" && pwd)"
dir="$1"; shift
name=${APPNAME:-HMDA}RAW12
mkdir -p "$dir"
rm -f "$dir/$name.sdf" "$dir/temp_snapshot.sdf"
if [ "$APPNAME" = PMIC ]; then
  mkdir -p "$dir/$name"; rm -f "$dir/$name/$name.sdf"
  { cat "$here/master.sql" "$here/states.sql"; echo "UPDATE raw_data_state SET region_code = 1;"; } | sqlite3 "$dir/$name/$name.sdf"
  for state in $(sqlite3 "$dir/$name/$name.sdf" "SELECT state_code FROM raw_data_state"); do
    sed "s/CREATE TABLE lar_data /CREATE TABLE lar_data_$state /" "$here/lar_data.sql"
  done | cat - "$@" | sqlite3 "$dir/$name/$name.sdf"
  sqlite3 "$dir/temp_snapshot.sdf" < "$here/lar_data.sql"
  exit 0
fi
master=(); disks=()
for f in "$@"; do
  if [[ "$(basename "$f")" =~ disk[0-9]+ ]]; then disks+=("$f"); else master+=("$f"); fi
done
cat "$here/master.sql" "$here/states.sql" "${master[@]}" | sqlite3 "$dir/$name.sdf"
sqlite3 "$dir/temp_snapshot.sdf" < "$here/lar_data.sql"
for region in $(sqlite3 "$dir/$name.sdf" "SELECT DISTINCT region_code FROM raw_data_state WHERE region_code > 0"); do
  disk="$dir/${name}_$region/${name}_$region.sdf"
  mkdir -p "$(dirname "$disk")"; rm -f "$disk"
  for state in $(sqlite3 "$dir/$name.sdf" "SELECT state_code FROM raw_data_state WHERE region_code = $region"); do
    sed "s/CREATE TABLE lar_data /CREATE TABLE lar_data_$state /" "$here/lar_data.sql"
  done | sqlite3 "$disk"
  for f in "${disks[@]}"; do
    if [[ "$(basename "$f")" =~ disk${region}[^0-9] ]]; then sqlite3 "$disk" < "$f"; fi
  done
done
