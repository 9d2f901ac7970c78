#!/usr/bin/env bash
# Starts the LiveBid stand-in servers (stubs/LiveBidServer: the SOAP services, the main Web API and the
# auction conductor, which connects to ngircd from 20-ngircd.sh) in the background on the address that
# livebid-data.json names (127.0.0.1), and waits until it answers. Does nothing when it is up already.
set -euo pipefail
cd "$(dirname "$0")/../.."
port=$(sed -n 's#.*"ServerUrl": *"http://127.0.0.1:\([0-9]*\)".*#\1#p' stubs/LiveBidServer/livebid-data.json)
up() { (exec 3<>/dev/tcp/127.0.0.1/"$port") 2>/dev/null; }
up && exit 0
dotnet build stubs/LiveBidServer/LiveBidServer.csproj -v q -nologo >/tmp/livebid-server-build.log || { cat /tmp/livebid-server-build.log; exit 1; }
cd stubs/LiveBidServer
nohup dotnet bin/Debug/net10.0/LiveBidServer.dll >/tmp/livebid-server.log 2>&1 &
for _ in $(seq 150); do up && { echo "LiveBid servers on http://127.0.0.1:$port/ (log /tmp/livebid-server.log)"; exit 0; }; sleep 0.2; done
echo "LiveBid servers did not start; see /tmp/livebid-server.log" >&2; exit 1
