#!/usr/bin/env bash
# Compila el suite, levanta PostgreSQL y el sustituto de SQL Server, carga db/ y corre las pruebas (xunit bajo Mono).
# Uso, desde la raíz:  bash tests/run.sh
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
# Los programas escriben la bitácora con Environ("COMPUTERNAME"), que Linux no define (README).
export COMPUTERNAME=${COMPUTERNAME:-$(hostname)}
dotnet build LORVAVEX.sln -c Release -nologo -v q
bash db/setup.sh --fresh
if [ -f stubs/SqlServer/bin/SqlServer.pid ]; then kill "$(cat stubs/SqlServer/bin/SqlServer.pid)" 2>/dev/null || true; sleep 1; fi
bash stubs/SqlServer/start.sh
trap 'kill "$(cat stubs/SqlServer/bin/SqlServer.pid)" 2>/dev/null || true' EXIT
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
set +e
xvfb-run -a mono "$runner" bin/LORVAVEX.Tests.dll -noshadow -parallel none -xml /tmp/lorvavex-tests.xml
code=$?
set -e
python3 - <<'PY'
import xml.etree.ElementTree as ET
r = ET.parse('/tmp/lorvavex-tests.xml').getroot()
a = [x for x in r.iter('assembly')]
p = sum(int(x.get('passed', 0)) for x in a); f = sum(int(x.get('failed', 0)) + int(x.get('errors', 0) or 0) for x in a)
s = sum(int(x.get('skipped', 0)) for x in a)
print(f'{p} passed, {f} failed, {s} skipped')
PY
exit $code
