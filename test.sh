#!/usr/bin/env bash
# Builds all three parts, the stand-ins and the tests, lays out the ERP stand-in and runs the
# tests against it with the stand-in servers on 127.0.0.1. MariaDB must be running
# (stubs/erp-db/start-mariadb.sh). Ends with the line "N passed, N failed".
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all SYTAREL_ERP=${SYTAREL_ERP:-/tmp/sytarel-erp}
dotnet build SytaRel.slnx -nologo -v q
# a fresh ERP database for every run
for d in $(mysql -uroot -N -e "SHOW DATABASES LIKE 'hw\\_%'"); do mysql -uroot -e "DROP DATABASE \`$d\`"; done
bash stubs/erp-db/setup.sh "$SYTAREL_ERP" >/dev/null
T=$(mktemp -d)
mono stubs/TransferServer/bin/Debug/TransferServer.exe 8733 "$T/transfer" >"$T/transfer.log" 2>&1 &
P1=$!
mkdir -p "$T/etermin" && echo '{"pub-test":"priv-test-123"}' >"$T/etermin/keys.json"
mono stubs/eTermin/bin/Debug/net48/eTerminServer.exe 8744 "$T/etermin" >"$T/etermin.log" 2>&1 &
P2=$!
# the monitor's tests build its window (never shown): WinForms under Mono needs an X display.
# Xvfb picks a free display number itself and writes it to fd 3 once it accepts connections.
Xvfb -displayfd 3 -screen 0 1024x768x24 -nolisten tcp -ac 3>"$T/display" >"$T/xvfb.log" 2>&1 &
P3=$!
trap 'kill $P1 $P2 $P3 2>/dev/null || true' EXIT
for i in $(seq 150); do [ -s "$T/display" ] || ! kill -0 $P3 2>/dev/null && break; sleep 0.2; done
[ -s "$T/display" ] || { echo "Xvfb did not start:"; cat "$T/xvfb.log"; }
export DISPLAY=:$(head -1 "$T/display")
export SYTAREL_TRANSFER_DATA="$T/transfer" SYTAREL_ETERMIN_DATA="$T/etermin"
sleep 3
cd tests/SytaRel.Tests/bin/Debug
set +e
mono xunit.console.exe SytaRel.Tests.dll -noappdomain -parallel none 2>&1 | tee "$T/xunit.log"
rc=${PIPESTATUS[0]}
set -e
line=$(grep -E "Total: [0-9]+" "$T/xunit.log" | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$line"); failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$line")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$line")
echo "$((total - failed)) passed, $((failed + errors)) failed"
kill -0 $P3 2>/dev/null || { echo "Xvfb ended during the tests:"; cat "$T/xvfb.log"; }
exit $rc
