#!/usr/bin/env bash
# Stand-in for the ERP menu starting BOM_WO_Compare: lays out a local ERP folder, writes the launch
# file the menu would write (keys of M_Main.LoadAppData, CR LF lines), sets the environment the menu
# sets, starts the stand-in PostgreSQL databases (db/setup.sh) and runs the program under Mono the way
# a user's start runs it (no LMODE, so it copies itself to GSSTEMP and restarts from there).
#
#   stubs/erp/start.sh            ERP folder $ERP_ROOT (default /tmp/bomwo-erp), company $ERP_COMPANY (ABC)
#
# Layout of $ERP_ROOT:  Bin/GSSTASK.exe (job-stream runner, BMJ501 BOM cache), PLUGINS/GSSRL.exe (report
# runner), Files/ (FILESDIR: BOM cache .TMP files), temp/ (GSSTEMP: launch file, logs, jobstreams,
# GABBICALL files and reports, the restarted copy of the program), ETC/, PRGMS/.
set -euo pipefail

HERE=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
MAIN=$(cd "$HERE/../.." && pwd)
ERP_ROOT=${ERP_ROOT:-/tmp/bomwo-erp}
CO=${ERP_COMPANY:-ABC}
APP_DIR=$MAIN/src/bin/Debug/net48
TASK_DIR=$HERE/GSSTASK/bin/Debug/net48
RL_DIR=$HERE/GSSRL/bin/Debug/net48

# The program builds its paths with "\" (MONO_IOMAP maps them) and splits command lines on spaces.
case $ERP_ROOT in
  /*) ;;
  *) echo "ERP_ROOT must be an absolute path: $ERP_ROOT" >&2; exit 2 ;;
esac
if [[ $ERP_ROOT == *[[:space:]]* ]]; then echo "ERP_ROOT must not contain spaces: $ERP_ROOT" >&2; exit 2; fi

if [[ ! -f $APP_DIR/BOM_WO_Compare.exe || ! -f $TASK_DIR/GSSTASK.exe || ! -f $RL_DIR/GSSRL.exe ]]; then
  dotnet build "$MAIN/BOMWOCompare.sln"
fi

mkdir -p "$ERP_ROOT"/{Bin,PLUGINS,Files,temp,ETC,PRGMS}
cp -r "$TASK_DIR"/. "$ERP_ROOT/Bin/"
cp -r "$RL_DIR"/. "$ERP_ROOT/PLUGINS/"

# What the menu puts into the environment of the programs it starts.
export MONO_IOMAP=all
export MONO_PATH=$APP_DIR
export GSSTEMP=$ERP_ROOT/temp
export GLOBALPATH=$ERP_ROOT
export CDBSERVER=127.0.0.1
export COMMONDB=GlobalCommon
export GSCMPNYDB=GLOBAL$CO
export GSSMC=H1
export GSSACTU=1
export GSSUSERID=1
export GSSJOBSTID=0

# The launch file: KEY::value, CR LF after every line. Windows-style directories as the ERP writes
# them; Sys100 finds Bin by cutting "\Files" out of FILESDIR.
LAUNCH=$GSSTEMP/bomwo.launch
{
  printf '%s\r\n' \
    "COMPANYCODE::$CO" \
    "TERMINAL::001" \
    "USER::TESTUSER" \
    "USERID::1" \
    "PROGRAMSDIR::$ERP_ROOT\\PRGMS" \
    "FILESDIR::$ERP_ROOT\\Files" \
    "ETCDIR::$ERP_ROOT\\ETC" \
    "MENUIPM::0" \
    "LC1::001" \
    "LC2::001" \
    "GSSVER::2019" \
    "PID::$$" \
    "DEBUG::1" \
    "SKINNAME::Office 2013"
} > "$LAUNCH"

# PostgreSQL with the stand-in company and common databases (idempotent).
bash "$HERE/db/setup.sh" "$CO"

# The first process copies itself to $GSSTEMP and ends; the restarted copy is the one the user sees.
# Wait for that copy too, so that xvfb-run keeps its display until the program is closed.
export APP_DIR LAUNCH
RUN='rc=0; mono "$APP_DIR/BOM_WO_Compare.exe" "$LAUNCH" || rc=$?
while pgrep -f -- "$GSSTEMP/BOM_WO_Compare.exe" > /dev/null; do sleep 1; done
exit $rc'
if [[ -z ${DISPLAY:-} ]]; then
  exec xvfb-run -a bash -c "$RUN"
else
  exec bash -c "$RUN"
fi
