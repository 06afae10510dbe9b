#!/bin/sh
# Makes a staging folder of LorriLia inspections for trying the Library Agent: one folder per
# inspection, each holding NASSCOv6.ptd (a copy of the NASSCOv6.src template that data/install.sh
# puts in place) with one mainline inspection and its observations.
# Usage: 023_PT/example/make_staging.sh DIR [template]   (needs sqlite3)
set -e
dir="${1:?usage: make_staging.sh DIR [template]}"
tpl="${2:-/usr/local/share/CommonFiles/VelviRix/NASSCOv6.src}"
mkdir -p "$dir/Staging" "$dir/Archive"
n=0
for insp in "MH1_MH2" "MH2_MH3" "MH3_MH4"; do
    n=$((n + 1))
    up="${insp%_*}"; down="${insp#*_}"
    mkdir -p "$dir/Staging/$insp"
    cp "$tpl" "$dir/Staging/$insp/NASSCOv6.ptd"
    sqlite3 "$dir/Staging/$insp/NASSCOv6.ptd" <<SQL
INSERT INTO Runs (RunID, Upstream_MH, Downstream_MH, [Date], Street, City, Total_Length)
  VALUES (1, '$up', '$down', '2024-03-0$n 00:00:00', 'Main St', 'Springfield', 120.5);
INSERT INTO Details (RunID, ConditionCode, Footage, Comment) VALUES (1, 'AMH', 0, 'Start');
INSERT INTO Details (RunID, ConditionCode, Footage, Comment) VALUES (1, 'CL', 12.5, 'Crack');
INSERT INTO Attachments (RunID, Filename, FileLocation, Description) VALUES (1, 'snap1.jpg', '', 'Snapshot');
SQL
done
echo "$dir/Staging"
