#!/usr/bin/env bash
# Builds everything and runs the tests: installs what is missing (Mono with Windows Forms,
# Xvfb, PostgreSQL), starts PostgreSQL with the stand-in ERP databases, then runs
# `dotnet test` under Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v xvfb-run >/dev/null || need+=(xvfb xauth)
command -v pg_ctlcluster >/dev/null || need+=(postgresql)
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi
bash stubs/erp/db/setup.sh
export MONO_IOMAP=all
dotnet build BOMWOCompare.sln
xvfb-run -a dotnet test BOMWOCompare.sln --no-build "$@"
