#!/usr/bin/env bash
# Start command of the program here: builds what the stand-in web server serves (the licence
# database from server/acit.sql, packed with gcab), starts the server on 127.0.0.1, writes what
# an installed ARM leaves (InstalledArm.exe) with its Azure tool (ARMazure.exe under
# ARM_Install\Azure in the definition root), points the AWS SDK at the server
# (AWS_ENDPOINT_URL_S3), runs "mono ARMupdtInst.exe" with the arguments given, and stops the
# server when the program ends.
# Usage: bash stubs/start.sh [RunType|ForceUpdate|UserName|Password|DoNotCloseARM] [/UseTemp|/UseDefRoot]
# ARM_STUB_PORT (default 8642) and ARM_STUB_RUN (default /tmp/armstub) may be set.
set -u
here=$(cd "$(dirname "$0")" && pwd)
top=$(dirname "$here")
port=${ARM_STUB_PORT:-8642}
run=${ARM_STUB_RUN:-/tmp/armstub}
bin() { echo "$here/$1/bin/Debug/net48"; }
out="$top/src/bin/Debug/net48"
for exe in "$out/ARMupdtInst.exe" "$(bin server)/WebServer.exe" "$(bin expand)/expand.exe" \
           "$(bin installedarm)/InstalledArm.exe" "$(bin installer)/installer.exe" "$(bin azure)/ARMazure.exe"; do
  [ -f "$exe" ] || { dotnet build "$top/ARMupdtInst.slnx" -v q -nologo || exit 1; break; }
done

data="$run/data"
mkdir -p "$data/files.gdmdata.example/ARMupdt"
[ -d "$here/server/data" ] && cp -r "$here/server/data/." "$data/"
cp "$(bin installer)/installer.exe" "$data/installer.exe"
rm -f "$run/ACIT2017.mdb"
sqlite3 "$run/ACIT2017.mdb" < "$here/server/acit.sql" || exit 1
echo "Stand-in for the Jet system database" > "$run/ACIT.mdw"
(cd "$run" && gcab -c -n "$data/files.gdmdata.example/ARMupdt/ACIT2017mdb.cab" ACIT2017.mdb &&
              gcab -c -n "$data/files.gdmdata.example/ARMupdt/ACITmdw.cab" ACIT.mdw) || exit 1

export MONO_IOMAP=all
export ARM_STUB_DATA="$data"
export AWS_ENDPOINT_URL_S3="http://127.0.0.1:$port"
chmod +x "$(bin expand)/expand.exe"
export PATH="$(bin expand):$PATH"
mono "$(bin server)/WebServer.exe" "$data" "$port" &
server=$!
trap 'kill $server 2>/dev/null' EXIT
mono "$(bin installedarm)/InstalledArm.exe" "$run/ARM" "$run/ARMdef" "$port"
mkdir -p "$run/ARMdef/ARM_Install/Azure" && cp "$(bin azure)/ARMazure.exe" "$run/ARMdef/ARM_Install/Azure/"
cd "$out" && mono ARMupdtInst.exe "$@"
