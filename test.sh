#!/usr/bin/env bash
# Installs what is missing, starts the services on a fresh database, builds, runs every test.
# Ends with "N passed, N failed"; exits non-zero when a test fails.
source "$(dirname "$0")/scripts/servicios.sh"
trap detener_servicios EXIT
iniciar_servicios nueva
cd "$RAIZ"
dotnet build tests/torreVio.Tests -v q -nologo >"$VAR/build.log" 2>&1 || { grep -E "error" "$VAR/build.log" | sort -u; cat "$VAR/build.log" | tail -5; exit 1; }
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
set +e
timeout -k 10 900 xvfb-run -a -s "-screen 0 1600x1000x24" mono "$RUNNER" tests/torreVio.Tests/bin/Debug/net48/torreVio.Tests.dll \
  -parallel none -noshadow -nologo -xml "$VAR/resultados.xml" ${PRUEBAS:+-method "$PRUEBAS"}
python3 - "$VAR/resultados.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
try:
    r = ET.parse(sys.argv[1]).getroot()
    total = sum(int(a.get('total', 0)) for a in r.iter('assembly'))
    failed = sum(int(a.get('failed', 0)) + int(a.get('errors', 0)) for a in r.iter('assembly'))
    skipped = sum(int(a.get('skipped', 0)) for a in r.iter('assembly'))
except Exception:
    total, failed, skipped = 0, 1, 0
print(f"{total - failed - skipped} passed, {failed} failed")
sys.exit(1 if failed or total == 0 else 0)
PY
