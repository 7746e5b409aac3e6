#!/usr/bin/env bash
# Starts the CAD stand-in with one part's PelroNor.dll loaded, reading commands from standard input.
#   ./start.sh 001   (AutoCAD part)     ./start.sh 002   (BricsCAD part)
# Where there is no display: xvfb-run -a ./start.sh 001
set -euo pipefail
cd "$(dirname "$0")"
case "${1:-}" in
  001) host=stubs/acad/bin/Debug/net48/AcadStandIn.exe; programKey=SampleVendor/CoordinateExtractor2 ;;
  002) host=stubs/brx/bin/Debug/net48/BrxStandIn.exe; programKey=JonasPetraitis/CoordinateExtractor2 ;;
  *) echo "usage: $0 001|002" >&2; exit 2 ;;
esac
dotnet build -nologo -v q -clp:ErrorsOnly "$1_PelroNor/src/PelroNor.vbproj" >&2
# The install step: the key HKCU\Software\<programKey>, with no value in it. Mono keeps HKCU under
# ~/.mono/registry, one folder a key, in lower case.
mkdir -p "$HOME/.mono/registry/CurrentUser/software/${programKey,,}"
exec mono "$host" "$1_PelroNor/src/bin/Debug/net48/PelroNor.dll"
