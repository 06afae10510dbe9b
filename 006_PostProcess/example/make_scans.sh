#!/bin/sh
# Makes a scan folder for PostProcess: ./make_scans.sh <folder> [count]  (<folder>/SCANS and <folder>/FRONTVIEW)
set -e
here="$(cd "$(dirname "$0")" && pwd)"
exe="${TMPDIR:-/tmp}/MakeScans.exe"
mcs -nologo -r:System.Drawing -out:"$exe" "$here/MakeScans.cs"
mono "$exe" "$1/SCANS" "${2:-6}"
