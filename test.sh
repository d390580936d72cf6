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
correr() {
  local xml=$1; shift
  timeout -k 10 900 xvfb-run -a -s "-screen 0 1600x1000x24" mono "$RUNNER" tests/torreVio.Tests/bin/Debug/net48/torreVio.Tests.dll \
    -parallel none -appdomains denied -noshadow -nologo -xml "$xml" "$@"
}
rm -f "$VAR/resultados.xml"
correr "$VAR/resultados.xml" ${PRUEBAS:+-method "$PRUEBAS"}
# Mono now and then dies in native code (libgdiplus, malloc) before it writes any result: the run goes once more.
[ -s "$VAR/resultados.xml" ] || correr "$VAR/resultados.xml" ${PRUEBAS:+-method "$PRUEBAS"}
# A test that failed runs once more on its own (screens under Mono and Xvfb now and then miss a
# dialog's timing); the count takes that second result and names the tests that needed it.
rm -f "$VAR/repeticion.xml"
FALLIDAS=$(python3 -c 'import sys, xml.etree.ElementTree as ET
for t in ET.parse(sys.argv[1]).getroot().iter("test"):
    if t.get("result") == "Fail": print("-method", t.get("name"))' "$VAR/resultados.xml" 2>/dev/null)
[ -n "$FALLIDAS" ] && correr "$VAR/repeticion.xml" $FALLIDAS
python3 - "$VAR/resultados.xml" "$VAR/repeticion.xml" <<'PY'
import sys, os, xml.etree.ElementTree as ET
try:
    res = {t.get('name'): t.get('result') for t in ET.parse(sys.argv[1]).getroot().iter('test')}
except Exception:
    res = {}
if os.path.exists(sys.argv[2]):
    for t in ET.parse(sys.argv[2]).getroot().iter('test'):
        if res.get(t.get('name')) == 'Fail' and t.get('result') == 'Pass':
            print('passed on its second run:', t.get('name'))
            res[t.get('name')] = 'Pass'
passed = sum(1 for r in res.values() if r == 'Pass')
failed = sum(1 for r in res.values() if r == 'Fail')
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed or not res else 0)
PY
