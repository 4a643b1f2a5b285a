#!/usr/bin/env bash
# Lays out a Comet site in a folder (default /tmp/cometrun) and starts the loader there, under $DISPLAY:
#   server/Update/Comet16.accde, CurrentVersion.ini   the server share (laid out once; blank frontend)
#   client/CometRun.exe, CometRun.ini (CometPath= the server folder), CometINI.MDB (blank placeholder)
#   access/MSACCESS.EXE, the Access stand-in, registered as Access 16 in Mono's registry under registry/
#   bin/Notepad.exe and bin/notepad.exe, the Notepad stand-in, put on PATH
# Comet.ini and the other files the loader leaves are kept. A second argument names the loader (CometRDS.exe).
set -euo pipefail
repo=$(cd "$(dirname "$0")/.." && pwd)
mkdir -p "${1:-/tmp/cometrun}" && site=$(cd "${1:-/tmp/cometrun}" && pwd)
loader=${2:-CometRun.exe}
if [ ! -d "$site/server" ]; then
    mkdir -p "$site/server/Update"
    : > "$site/server/Update/Comet16.accde"
    printf 'Date New Version Copied=%s\r\n' "$(date '+%Y-%m-%d %H:%M')" > "$site/server/Update/CurrentVersion.ini"
fi
command=$site/registry/LocalMachine/software/classes/access.application.16/shell/open/command
mkdir -p "$site/client" "$site/access" "$site/bin" "$command"
cp "$repo"/out/CometRun/* "$site/client/"
[ "$loader" = CometRun.exe ] || cp "$site/client/CometRun.exe" "$site/client/$loader"
sed -i "s|^CometPath=.*|CometPath=$site/server/\r|" "$site/client/CometRun.ini"
[ -f "$site/client/CometINI.MDB" ] || : > "$site/client/CometINI.MDB"
cp "$repo/out/MSACCESS/MSACCESS.EXE" "$site/access/"
printf '<values>\n<value name=""\ntype="string">&quot;%s&quot; &quot;%%1&quot;</value>\n</values>\n' \
    "$site/access/MSACCESS.EXE" > "$command/values.xml"
install -m 755 "$repo/out/Notepad/Notepad.exe" "$site/bin/Notepad.exe"
install -m 755 "$repo/out/Notepad/Notepad.exe" "$site/bin/notepad.exe"
cd "$site/client"
PATH=$site/bin:$PATH MONO_REGISTRY_PATH=$site/registry MONO_IOMAP=all exec mono "$loader"
