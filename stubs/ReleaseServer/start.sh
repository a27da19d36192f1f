#!/usr/bin/env bash
# Starts the stand-in release server (ReleaseServer.exe, built with the solution) in the background
# on 127.0.0.1:<port>, serving a release file that announces <version> (by default one newer than
# the built program's), and points the program's setting ReleaseServer (its Configuration.xml) at it.
# Usage: stubs/ReleaseServer/start.sh [port] [version]      Stop: kill "$(cat /tmp/dd-releases/server.pid)"
set -euo pipefail
root=$(cd "$(dirname "$0")/../.." && pwd)
port=${1:-8765}
bin() { if [ -n "${BUILD_TAG:-}" ]; then echo "/tmp/ddbuild/$BUILD_TAG/$1/bin/Debug/net48"; else echo "$root/$2/bin/Debug/net48"; fi; }
exe=$(bin DataDumpDevices 002_DataDumpDevices/src)/DataDumpDevices.exe
server=$(bin ReleaseServer stubs/ReleaseServer)/ReleaseServer.exe
dir=/tmp/dd-releases
mkdir -p "$dir"

current=$(ikdasm -assembly "$exe" | sed -n 's/^Version: *//p')
IFS=. read -r a b c d <<<"$current"
version=${2:-$a.$b.$c.$((d + 1))}
# The download is the program itself, so that the announced hash is that of the download.
cp "$exe" "$dir/DataDumpDevices-$version.exe"
printf '%s\n%s\n%s\n%s\n' "$version" "$(LC_ALL=C date +'%Y %b %d')" \
  "$(sha256sum "$dir/DataDumpDevices-$version.exe" | cut -d' ' -f1)" \
  "http://127.0.0.1:$port/releases/DataDumpDevices-$version.exe" > "$dir/DataDumpDevices.txt"

# The setting, in the file that XmlConfig keeps under ApplicationData (~/.config under Mono).
cfg=${XDG_CONFIG_HOME:-$HOME/.config}/SelviRex/DataDumpDevices-$a/Configuration.xml
mkdir -p "$(dirname "$cfg")"
[ -f "$cfg" ] || printf '<?xml version="1.0" encoding="UTF-8" ?>\n<configuration>\n  <sections></sections>\n  <settings></settings>\n</configuration>\n' > "$cfg"
sed -i -e 's#<setting name="ReleaseServer"[^>]*/>##' \
  -e "s#</settings>#<setting name=\"ReleaseServer\" value=\"http://127.0.0.1:$port/releases/{0}.txt\" /></settings>#" "$cfg"

# A server that this script started before gives way to the new one.
if [ -f "$dir/server.pid" ] && ps -p "$(cat "$dir/server.pid")" -o args= | grep -q ReleaseServer.exe; then
  kill "$(cat "$dir/server.pid")" && sleep 0.5
fi
nohup mono "$server" "$port" "$dir" >"$dir/server.log" 2>&1 &
echo $! > "$dir/server.pid"
echo "Release server on 127.0.0.1:$port announces $version (program $current); setting in $cfg"
