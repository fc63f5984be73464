#!/usr/bin/env bash
# Builds the program and runs its tests under Mono, with the services that the tests need.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
export DISPLAY="${DISPLAY:-:97}"
pids=()
cleanup() { for p in "${pids[@]}"; do kill "$p" 2>/dev/null || true; done; bash stubs/ldap/start-slapd.sh stop; }
trap cleanup EXIT
if [ ! -e "/tmp/.X11-unix/X${DISPLAY#:}" ]; then
    Xvfb "$DISPLAY" -screen 0 1280x1024x24 -nolisten tcp >/dev/null 2>&1 & pids+=($!)
    for _ in $(seq 50); do [ -e "/tmp/.X11-unix/X${DISPLAY#:}" ] && break; sleep 0.2; done
fi
# Without a window manager Mono never raises a form's Activated event: Power Search's progress dialog
# (ProgressDialog2) starts its worker from it; the other progress dialog starts the collectors from Shown.
# (Where the display has one already, this one exits at once.)
matchbox-window-manager -use_titlebar no >/dev/null 2>&1 & pids+=($!)
# The AD stand-in (slapd with the test domain corp.test); the tests connect to the server name it prints.
EVR_LDAP_SERVER="$(bash stubs/ldap/start-slapd.sh)"; export EVR_LDAP_SERVER
# The mail server stand-in on 127.0.0.1 port 25 keeps each message that the tests send in a folder of its own.
EVR_SMTP_MAIL=$(mktemp -d); export EVR_SMTP_MAIL
python3 -W ignore stubs/smtp/smtp-sink.py & pids+=($!)
for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/25) 2>/dev/null && break; sleep 0.1; done
dotnet build EVRENO.sln -nologo -v:q "-p:EVR_OUT=${EVR_OUT:-}"
# Each test class runs in a test host of its own: the forms, the display and the program's globals
# don't carry over from one class to the next.
log=$(mktemp)
rc=0
# The tests keep their data folder, tasks and stored profiles in a home of their own.
testhome=$(mktemp -d)
classes=${TEST_CLASSES:-$(grep -l "<Fact" tests/*.vb | xargs -n1 basename | sed 's/\.vb$//')}
# Mono's WinForms now and then brings a test host down outright; such a class runs once more, and
# only its second run counts. A failed assertion is never run again.
for class in $classes; do
    for try in 1 2; do
        one=$(mktemp)
        crc=0
        HOME="$testhome" DOTNET_CLI_HOME="$testhome" dotnet test tests/Tests.vbproj --no-build -nologo --logger "console;verbosity=normal" \
            --blame-hang-timeout 5m --filter "FullyQualifiedName~Tests.$class." "$@" 2>&1 | tee "$one" || crc=$?
        if [ $crc -ne 0 ] && [ $try -eq 1 ] && grep -q "Test host process crashed" "$one"; then
            echo "test.sh: the test host of $class crashed; running $class once more"
            rm -f "$one"; continue
        fi
        # A test that never ended is counted neither passed nor failed: the class fails.
        ended=0
        for n in $(grep -oP '^\s+(Passed|Failed|Skipped):\s+\K\d+' "$one" || true); do ended=$((ended + n)); done
        total=$(grep -oP '^Total tests:\s+\K\d+' "$one" | tail -1 || true)
        if [ -n "$total" ] && [ "$total" -ne "$ended" ]; then
            echo "test.sh: $class has $total tests, of which $ended ended"; crc=1
        fi
        cat "$one" >> "$log"; rm -f "$one"
        [ $crc -eq 0 ] || rc=$crc
        break
    done
done
passed=$(grep -oP '^\s+Passed:\s+\K\d+' "$log" | awk '{s+=$1} END {print s+0}' || true)
failed=$(grep -oP '^\s+Failed:\s+\K\d+' "$log" | awk '{s+=$1} END {print s+0}' || true)
echo "${passed:-0} passed, ${failed:-0} failed"
rm -rf "$log" "$testhome" "$EVR_SMTP_MAIL"
exit $rc
