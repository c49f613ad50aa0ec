#!/bin/bash
# Builds the stand-ins into stubs/bin, the folder that the README's commands put on MONO_PATH and
# LD_LIBRARY_PATH.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build System.ServiceProcess
dotnet build sceye_menucam2
gcc -shared -fPIC -Wall -o bin/libCheckComponents.so CheckComponents/check_service.c
