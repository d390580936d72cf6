#!/usr/bin/env bash
# Installs what is missing, starts the services and the stand-ins, then the program.
source "$(dirname "$0")/scripts/servicios.sh"
trap detener_servicios EXIT
iniciar_servicios
cd "$RAIZ"
dotnet build src -v q -nologo >"$VAR/build.log" 2>&1 || { grep -E "error" "$VAR/build.log" | sort -u; exit 1; }
set +e
if [ -n "$DISPLAY" ]; then
  mono src/bin/Debug/net48/torreVio.exe
else
  xvfb-run -a -s "-screen 0 1600x1000x24" mono src/bin/Debug/net48/torreVio.exe
fi
