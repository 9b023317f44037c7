#!/usr/bin/env bash
# Starts the PDA server stand-in and the program (under Xvfb where no display is set).
# Stop: the program's exit picture ends it (or Ctrl+C here); the stand-in stops with it.
set -euo pipefail
cd "$(dirname "$0")"
port=${PORT:-13000}
dotnet build stubs/PdaServer/PdaServer.vbproj -c Release -nologo -v q "-clp:ErrorsOnly;NoSummary"
dotnet build src/ZenvaVio.vbproj -c Release -nologo -v q "-clp:ErrorsOnly;NoSummary"
app=src/bin/Release/net48
# Settings that point the program at the stand-in on this machine: written at the first start;
# a start with PORT given sets server and port again and keeps the other settings.
if [ ! -f $app/KonfigPDA.ini ]; then
  printf 'SERVER{#}127.0.0.1{#}\r\nPORT{#}%s{#}\r\nAAPWLAN{#}ZenvaVio{#}\r\n' "$port" > $app/KonfigPDA.ini
elif [ -n "${PORT:-}" ]; then
  sed -i "s/^SERVER{#}[^{]*/SERVER{#}127.0.0.1/; s/^PORT{#}[^{]*/PORT{#}$port/" $app/KonfigPDA.ini
fi
mono stubs/PdaServer/bin/Release/net48/PdaServer.exe "$port" &
server=$!
trap 'kill $server' EXIT
export MONO_IOMAP=all LANG=de_DE.UTF-8
if [ -n "${DISPLAY:-}" ]; then mono $app/ZenvaVio.exe; else xvfb-run -a mono $app/ZenvaVio.exe; fi
