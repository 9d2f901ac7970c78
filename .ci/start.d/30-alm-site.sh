#!/usr/bin/env bash
# Starts the ALM site (PostgreSQL, fastcgi-mono-server4, nginx) on 127.0.0.1:8480 for
# tests/ALM.Site.Tests.
set -euo pipefail
exec bash "$(dirname "$0")/../../001_ALM/host/start.sh"
