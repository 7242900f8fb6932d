#!/usr/bin/env bash
# Starts the stand-in server (not the real service) on a copy of the sample data, then the program
# pointed at it through local.config. Usage: bash stubs/start.sh [download|upload|calravio]
set -euo pipefail
cd "$(dirname "$0")/.."
port=${PORT:-8765}
dotnet build -v q stubs/StandIn.vbproj -o out/stand-in
dotnet build -v q src/FileDownloader.vbproj -o out/app
rm -rf out/data && cp -r stubs/sample out/data
mono out/stand-in/StandIn.exe "$port" out/data &
trap 'kill $!' EXIT
job=${1:-download}
service=""
if [ "$job" = calravio ]; then service='<add key="service" value="calravio" />'; job=download; fi
cat > out/app/local.config <<END
<appSettings>
  $service
  <add key="toolAction" value="$job" />
  <add key="creatorUrl" value="http://127.0.0.1:$port" />
  <add key="iamUrl" value="http://127.0.0.1:$port" />
  <add key="calravioIamUrl" value="http://127.0.0.1:$port" />
  <add key="calravioCreatorUrl" value="http://127.0.0.1:$port" />
</appSettings>
END
mkdir -p "out/app/C:/Logs"
cd out/app && MONO_IOMAP=all mono FileDownloader.exe
