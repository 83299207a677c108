#!/usr/bin/env bash
# Builds every part of ElumTools (ElumTools.sln) for net48; run the results under Mono.
set -euo pipefail
cd "$(dirname "$0")"
bash stubs/Helios/build.sh
bash stubs/WinINet/build.sh
dotnet build ElumTools.sln -nologo -v q -clp:ErrorsOnly "$@"
