#!/bin/sh
# Makes the data files the programs open (SQLite files standing in for the product's Access
# files, opened through stubs/Jet) from the SQL scripts in data/sql, puts them where each program
# looks, and sets the registry values that point at them.
# Needs sqlite3 (Debian package sqlite3) and Mono's csharp (mono-complete). Run as root: the
# registry values are under HKEY_LOCAL_MACHINE (Mono keeps it in /etc/mono/registry).
# Usage: data/install.sh [folder]   (default /usr/local/share/CommonFiles)
#
# On Mono, Environment.SpecialFolder.CommonProgramFiles is "", so the files are put in one folder
# standing for "Common Files", under the company folder each part names, and the registry values
# that each part falls back to point there:
#   VelviRix/             NASSCOv6.src, the PACP/MACP exchange templates     (017 NASSCOExchange,
#                         NASSCOUtility.NewLibrary), the certificate PDFs      (017 About logos)
#   Example Software/     the exchange templates, PACPLogicv420/442/603.src  (017 NASSCOValidate)
#   Mirelia Technologies/ PACPLogicv603.src                                  (024 PTADO)
#   Northwind Systems/    NASSCOv6.src                                       (026 TestandCopyTemplates)
#   LorriLia Templates/   NASSCOv6.ptm, registered as a template              (026 template menus)
set -e
here="$(cd "$(dirname "$0")" && pwd)"
sql="$here/sql"
base="${1:-/usr/local/share/CommonFiles}"
build="$(mktemp -d)"
trap 'rm -rf "$build"' EXIT

make() { # make FILE SCRIPT... [-- SQL]: one sqlite3 session over the shared lists and the scripts
    out="$build/$1"; shift
    extra=""
    files="$sql/lists.sql"
    while [ $# -gt 0 ]; do
        if [ "$1" = "--" ]; then extra="$2"; break; fi
        files="$files $sql/$1"; shift
    done
    rm -f "$out"
    # Jet compares text without case: each text column gets SQLite's NOCASE collation.
    { cat $files; printf '%s\n' "$extra"; } | sed -E 's/ (TEXT(\([0-9]+\))?)([,) ]|$)/ \1 COLLATE NOCASE\3/g' | sqlite3 -bail "$out"
}

make NASSCOv6.src lorrilia.sql lorrilia_rows.sql
make PACPExchangev22.src pacp22.sql
make PACPv420.src valid_pacp.sql pacp.sql -- "INSERT INTO PACP_Version VALUES ('4.2.0');"
make PACPv432.src valid_pacp.sql pacp.sql -- "INSERT INTO PACP_Version VALUES ('4.3.2');"
make PACP_LACPv442.src valid_pacp.sql pacp.sql lacp.sql -- "INSERT INTO PACP_Version VALUES ('4.4.2');"
make PACP_LACPv602.src valid_pacp.sql pacp.sql lacp.sql -- "INSERT INTO PACP_Version VALUES ('6.0.2');"
make MACPv425.src macp.sql -- "INSERT INTO MACP_Version VALUES ('4.2.5');"
make MACPv432.src macp.sql -- "INSERT INTO MACP_Version VALUES ('4.3.2');"
make MACPv440.src macp.sql -- "INSERT INTO MACP_Version VALUES ('4.4.0');"
make MACPv605.src macp.sql -- "INSERT INTO MACP_Version VALUES ('6.0.5');"
make PACPLogicv420.src logic.sql -- "INSERT INTO PACP_Version VALUES ('4.2');"
make PACPLogicv442.src logic.sql -- "INSERT INTO PACP_Version VALUES ('4.4.2');"
make PACPLogicv603.src logic.sql -- "INSERT INTO PACP_Version VALUES ('6.0.3');"

exchange="PACPExchangev22.src PACPv420.src PACPv432.src PACP_LACPv442.src PACP_LACPv602.src MACPv425.src MACPv432.src MACPv440.src MACPv605.src"
put() { # put FOLDER FILE...
    d="$base/$1"; shift
    mkdir -p "$d"
    for f in "$@"; do install -m 0644 "$build/$f" "$d/$f"; done
}
put "VelviRix" NASSCOv6.src $exchange
for k in PACP LACP MACP; do install -m 0644 "$here/certificates/LorriLia $k 6 Cert.pdf" "$base/VelviRix/"; done
put "Example Software" $exchange PACPLogicv420.src PACPLogicv442.src PACPLogicv603.src
put "Mirelia Technologies" PACPLogicv603.src
put "Northwind Systems" NASSCOv6.src
mkdir -p "$base/LorriLia Templates"
install -m 0644 "$build/NASSCOv6.src" "$base/LorriLia Templates/NASSCOv6.ptm"

# Registry values (HKLM) that the parts read when a file is not under Common Files.
DATA_BASE="$base" csharp -e '
var b = System.Environment.GetEnvironmentVariable("DATA_BASE");
System.Action<string, string, string> set = (k, n, v) => Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\" + k, n, v);
set(@"VelviRix\NASSCO Exchange", "NASSCOTemplateSource", System.IO.Path.Combine(b, "VelviRix", "NASSCOv6.src"));
set(@"VelviRix\NASSCO Exchange", "PACPExchangeFolder", System.IO.Path.Combine(b, "VelviRix"));
set(@"VelviRix\NASSCO Exchange", "MACPExchangeFile", System.IO.Path.Combine(b, "VelviRix", "MACPv605.src"));
set(@"Peninsular Technologies\NASSCO Exchange", "NASSCOTemplateSource", System.IO.Path.Combine(b, "VelviRix", "NASSCOv6.src"));
foreach (var k in new[] { "PACP", "LACP", "MACP" })
    set(@"Peninsular Technologies\NASSCO Exchange", k + "CertificatePath", System.IO.Path.Combine(b, "VelviRix", "LorriLia " + k + " 6 Cert.pdf"));
set(@"Example Software\NASSCO Exchange", "PACPExchangeFolder", System.IO.Path.Combine(b, "Example Software"));
set(@"Example Software\NASSCO Exchange", "MACPExchangeFolder", System.IO.Path.Combine(b, "Example Software"));
set(@"Example Software\NASSCO Exchange", "PACPLogicFile", System.IO.Path.Combine(b, "Example Software", "PACPLogicv603.src"));
set(@"Mirelia Technologies\NASSCO Exchange", "PACPLogicFile", System.IO.Path.Combine(b, "Mirelia Technologies", "PACPLogicv603.src"));
set(@"Northwind Systems\LorriLia Scan\Prefs\NASSCOv6", "TemplateLocation", System.IO.Path.Combine(b, "LorriLia Templates", "NASSCOv6.ptm"));
' </dev/null
echo "data files installed in $base"
