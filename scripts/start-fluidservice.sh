#!/bin/sh
# Starts the SMS gateway service (004) under mono-service beside the site, in <app>/web (start-site.sh):
# builds it into <app>/web/bin and puts FluidService.exe into <app>/web, since it reads data/fluidcfg.mdb
# under its own folder as the site does; the parts it uses load from bin (MONO_PATH). It runs in the
# background; kill $(cat <app>/web/FluidService.lock) stops it.
set -eu
[ $# -eq 1 ] || { echo "usage: $0 <appfolder>" >&2; exit 2; }
src=$(cd "$(dirname "$0")/.." && pwd)
sh "$src/scripts/create-data.sh" "$1"
web=$(cd "$1/web" && pwd)
dotnet build "$src/004_FluidService/src/FluidService.vbproj" -o "$web/bin"
mv "$web/bin/FluidService.exe" "$web/bin/FluidService.exe.config" "$web/"
cd "$web"
MONO_IOMAP=all MONO_PATH="$web/bin" mono-service -l:"$web/FluidService.lock" FluidService.exe
