#!/usr/bin/env bash
# Starts Debian's ngircd on 127.0.0.1:16667 with stubs/ngircd/ngircd.conf (LiveBid's IRC server)
# and waits until it accepts connections. Does nothing when it is up already.
set -euo pipefail
cd "$(dirname "$0")/../.."
up() { (exec 3<>/dev/tcp/127.0.0.1/16667) 2>/dev/null; }
up && exit 0
/usr/sbin/ngircd -f "$PWD/stubs/ngircd/ngircd.conf"
for _ in $(seq 50); do up && exit 0; sleep 0.2; done
echo "ngircd did not start" >&2; exit 1
