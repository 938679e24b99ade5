#!/usr/bin/env bash
# Installs what this machine lacks, builds every part and runs all its tests.
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v xauth >/dev/null || [ ! -e /usr/lib/libgdiplus.so ]; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete libgdiplus xvfb xauth
fi
export MONO_IOMAP=all
bash 001_BELNOTECDatabaseUI/test.sh
bash 002_DevExpressXtraReportsDesign/test.sh
