#!/usr/bin/env bash
# Makes a sample for the update server stand-in: OUT/server (the server root) and OUT/install
# (the updater's folder with an older product and local updater.xml). Usage: make-sample.sh OUT
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
out=$(mkdir -p "${1:?usage: make-sample.sh OUT}" && cd "$1" && pwd)
rm -rf "$out/server" "$out/install" "$out/work"
dfile="$out/server/telsavia.example/fl/dfile"
mkdir -p "$dfile/download/PMSW" "$out/server/telsavia.example" "$out/install" "$out/work/Reports"
manifest() { printf '<?xml version="1.0" encoding="utf-8"?>\n<updater>\n  <version>\n%s  </version>\n</updater>\n' "$1"; }
for v in 10.53.0.0 11.50.0.0; do
  dotnet build "$here/SampleProduct/Pmsw_Gst.vbproj" -nologo -v q -p:FileVersion=$v -p:Version=$v -o "$out/work/$v"
done
(cd "$out/work/11.50.0.0" && zip -q "$dfile/Pmsw_Gst.zip" Pmsw_Gst.exe)
echo "Report templates 2.1" > "$out/work/Reports/templates.txt"
(cd "$out/work" && zip -qr "$dfile/Reports.zip" Reports)
manifest "    <Pmsw_Gst.zip>11.50.0.0</Pmsw_Gst.zip>
    <Reports.zip>2.1.0</Reports.zip>
" > "$dfile/updater.xml"
echo '{ "product": "PMS", "files": [ "Pmsw_Gst.exe", "Reports\\templates.txt" ] }' > "$dfile/download/PMSW/softwarelist.json"
# The server that the password switches to holds Pmsw_Gst.zip only.
cp "$dfile/updater.xml" "$dfile/Pmsw_Gst.zip" "$out/server/telsavia.example/"
echo 'updater|PMS|Adm1n-2026|PMS|administrator' > "$out/server/credentials.txt"
cp -r "$here/../../src/bin/Debug/net48/." "$out/install/"
cp "$out/work/10.53.0.0/Pmsw_Gst.exe" "$out/install/"
manifest "    <Pmsw_Gst.zip>10.53.0.0</Pmsw_Gst.zip>
    <Reports.zip>2.0.0</Reports.zip>
" > "$out/install/updater.xml"
echo "Sample server root: $out/server  Sample install folder: $out/install"
