#!/usr/bin/env bash
# Builds every part and runs every test (as root, on a clean checkout):   ./test.sh
# stubs/start.sh first installs and starts what the tests need; a test run longer than 20
# minutes fails. The output also goes to stubs/run/test.log.
set -uo pipefail
cd "$(dirname "$0")"
ENVIRONMENT="$(stubs/start.sh)" || { echo "test.sh: stubs/start.sh failed" >&2; exit 1; }
eval "$ENVIRONMENT"
: > stubs/run/test.log
dotnet build BackOffice.slnx -nologo -v q 2>&1 | tee -a stubs/run/test.log
[ "${PIPESTATUS[0]}" -eq 0 ] || exit 1
LD_PRELOAD="$PTY_PRELOAD" timeout 1200 dotnet test BackOffice.slnx --no-build -nologo -m:1 2>&1 | tee -a stubs/run/test.log
exit "${PIPESTATUS[0]}"
