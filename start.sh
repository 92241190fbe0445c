#!/usr/bin/env bash
# Arranca el stand-in de SQL Server (si no está escuchando) y el programa bajo Mono con lo que necesita
# de stubs/. Compilar antes con: bash tests/run
set -euo pipefail
raiz="$(cd "$(dirname "$0")" && pwd)"
if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
  mono "$raiz/stubs/SqlServer/bin/Debug/SqlServer.exe" "$raiz/datos-siga" "$raiz/src/SIGA.sql" &
  sleep 2
fi
cd "$raiz/src/bin/Debug"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
  exec xvfb-run -a -s "-screen 0 1280x1024x24" mono MigradorNativo.exe
fi
exec mono MigradorNativo.exe
