#!/bin/bash
# Builds the two stand-ins for outside programs this machine lacks and puts them in place,
# the way the real ones are installed (run as root; CONFIGURATION defaults to Debug):
# - stubs/SqlServerCe: stand-in for the Windows-only SQL Server Compact engine. Built as
#   System.Data.SqlServerCe.dll 3.5.1.0 and 4.0.0.0, signed with a key made here by `sn -k`,
#   installed into Mono's GAC with gacutil, and registered in Mono's machine.config
#   <system.data><DbProviderFactories> as System.Data.SqlServerCe.3.5 and .4.0.
# - stubs/ConnectionManager: stand-in for gConnectionManager.exe, copied beside gsqlcmd.exe
#   in src/bin/$CONFIGURATION/net48/.
set -euo pipefail
cd "$(dirname "$0")"
CONFIGURATION=${CONFIGURATION:-Debug}
MACHINE_CONFIG=${MACHINE_CONFIG:-/etc/mono/4.5/machine.config}
build() { dotnet build -nologo -v q -c Release "$@" >/tmp/stubs-build.log 2>&1 || { cat /tmp/stubs-build.log >&2; return 1; }; }

# SQL Server Compact engine stand-in
key=SqlServerCe/obj/stand-in.snk
if [ ! -f "$key" ]; then mkdir -p SqlServerCe/obj; sn -q -k "$key" >/dev/null; fi
sn -q -p "$key" SqlServerCe/obj/stand-in.pub >/dev/null
token=$(sn -q -t SqlServerCe/obj/stand-in.pub | sed -n 's/.*Public Key Token: *\([0-9a-fA-F]*\).*/\1/p')
gacutil -u System.Data.SqlServerCe >/dev/null 2>&1 || true
sed -i '/invariant="System\.Data\.SqlServerCe\./d' "$MACHINE_CONFIG"
for v in 3.5.1.0 4.0.0.0; do
  build SqlServerCe/System.Data.SqlServerCe.vbproj -p:AssemblyVersion=$v -p:KeyFile="$PWD/$key"
  gacutil -i SqlServerCe/bin/Release/net48/System.Data.SqlServerCe.dll >/dev/null
  sed -i "/<DbProviderFactories>/a\\
\t    <add name=\"SQL Server Compact stand-in ${v%.*.*}\" invariant=\"System.Data.SqlServerCe.${v%.*.*}\" description=\"Stand-in for the Windows-only SQL Server Compact engine (stubs/install.sh)\" type=\"System.Data.SqlServerCe.SqlCeProviderFactory, System.Data.SqlServerCe, Version=$v, Culture=neutral, PublicKeyToken=$token\"/>" "$MACHINE_CONFIG"
done

# Connection manager stand-in
build ConnectionManager/gConnectionManager.vbproj
mkdir -p "../src/bin/$CONFIGURATION/net48"
cp ConnectionManager/bin/Release/net48/gConnectionManager.exe "../src/bin/$CONFIGURATION/net48/"
