#!/bin/sh
# Registers the LorriLia viewer stand-in (stubs/Programs/LorriLiaView.exe) where the Library Agent
# looks for the viewer (HKLM\SOFTWARE\VelviRix\LorriLia View, InstallPath), and
# makes the folder of the shared Libraries.txt list (CommonApplicationData\PT\View, /usr/share
# under Mono). Run as root (Mono keeps HKLM in /etc/mono/registry); needs Mono's csharp.
set -e
viewer="$(cd "$(dirname "$0")/../../stubs/Programs" && pwd)/LorriLiaView.exe"
mkdir -p /usr/share/PT/View
VIEWER="$viewer" csharp -e '
Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\VelviRix\LorriLia View", "InstallPath", System.Environment.GetEnvironmentVariable("VIEWER"));'
echo "$viewer"
