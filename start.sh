#!/usr/bin/env bash
# Arranca el programa bajo Mono con lo que necesita de stubs/ (compilado antes con: bash tests/run).
set -euo pipefail
cd "$(dirname "$0")/src/bin/Debug"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
  exec xvfb-run -a -s "-screen 0 1280x1024x24" mono MigradorNativo.exe
fi
exec mono MigradorNativo.exe
