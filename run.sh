#!/usr/bin/env bash
# bash run.sh test     instala lo que falta, arranca MariaDB, carga el esquema y el catálogo, compila todo y pasa las pruebas
# bash run.sh ejemplo  lo mismo, pero compila y ejecuta el ejemplo
set -euo pipefail
cd "$(dirname "$0")"
paquetes="mono-runtime mono-devel libmono-system-web4.0-cil libmono-system-data4.0-cil mariadb-server"
if ! dpkg -s $paquetes >/dev/null 2>&1; then
  apt-get update -q
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q $paquetes
fi
db/cargar.sh
case "${1:-test}" in
  test) dotnet test tests/Tests.vbproj ;;
  ejemplo) dotnet build -nologo -v q examples/Ejemplo/Ejemplo.vbproj && mono examples/Ejemplo/bin/Debug/net48/Ejemplo.exe ;;
  *) echo "uso: bash run.sh [test|ejemplo]" >&2; exit 2 ;;
esac
