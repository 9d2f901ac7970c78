#!/usr/bin/env bash
# Starts the app as Android starts it, on the stand-in Android (stubs/AndroidHost), after its servers:
# ngircd and the LiveBid stand-in. The page on screen is worked from this terminal (type "help").
set -euo pipefail
cd "$(dirname "$0")/../.."
bash .ci/start.d/20-ngircd.sh
bash .ci/start.d/40-livebid-server.sh
dotnet build stubs/AndroidHost/AndroidHost.csproj -v q -nologo
exec dotnet stubs/AndroidHost/bin/Debug/net10.0/AndroidHost.dll
