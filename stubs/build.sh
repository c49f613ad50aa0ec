#!/bin/bash
# Builds the stand-ins into stubs/bin, the folder that the README's commands put on MONO_PATH.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build System.ServiceProcess
