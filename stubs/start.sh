#!/usr/bin/env bash
# Starts what the programs and tests need on this machine, idempotently, and prints the
# environment to use:   eval "$(stubs/start.sh)"
# Installs missing Debian packages; starts Xvfb, PostgreSQL with the VISA_OPER schema, the SMTP
# server, CUPS with a PDF queue and the tax authority's services stand-in; builds the pseudo-
# terminal helper for the scale simulator. Progress goes to stderr, the environment to stdout.
set -euo pipefail
ROOT="$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)"
RUN="$ROOT/stubs/run"
mkdir -p "$RUN"
say() { echo "start.sh: $*" >&2; }

# --- Debian packages -----------------------------------------------------------------------
PKGS="mono-complete xvfb unixodbc odbc-postgresql postgresql python3-aiosmtpd python3-cryptography cups printer-driver-cups-pdf gcc poppler-utils"
MISSING=""
for p in $PKGS; do dpkg -s "$p" >/dev/null 2>&1 || MISSING="$MISSING $p"; done
if [ -n "$MISSING" ]; then
  say "installing$MISSING"
  apt-get update >&2
  DEBIAN_FRONTEND=noninteractive apt-get install -y $MISSING >&2
fi

# --- Display ---------------------------------------------------------------------------------
export DISPLAY=:99
if ! xdpyinfo -display :99 >/dev/null 2>&1 && ! pgrep -f "Xvfb :99" >/dev/null; then
  say "starting Xvfb :99"
  (setsid Xvfb :99 -screen 0 1280x1024x24 -noreset >"$RUN/xvfb.log" 2>&1 &)
  sleep 1
fi

# --- PostgreSQL with the VISA_OPER schema, reached through ODBC (odbc/odbc.ini, DSN TPV) ---
PGVER="$(ls /usr/lib/postgresql | sort -n | tail -1)"
if ! pg_lsclusters -h | grep -q "^$PGVER *main .*online"; then
  pg_lsclusters -h | grep -q "^$PGVER *main" || pg_createcluster "$PGVER" main >&2
  say "starting PostgreSQL $PGVER"
  pg_ctlcluster "$PGVER" main start >&2
fi
for i in $(seq 30); do su postgres -c "psql -qAtc 'select 1'" >/dev/null 2>&1 && break; sleep 1; done
su postgres -c "psql -qAtc \"select 1 from pg_roles where rolname='tpv'\"" | grep -q 1 ||
  su postgres -c "psql -qc \"create role tpv login password 'tpv'\"" >&2
su postgres -c "psql -qAtc \"select 1 from pg_database where datname='tpv'\"" | grep -q 1 ||
  su postgres -c "createdb -O tpv tpv" >&2
PGPASSWORD=tpv PGOPTIONS="--client-min-messages=warning" psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U tpv -d tpv -f "$ROOT/001_Visa/sql/visa_oper.sql" >&2

# --- SMTP: Debian's aiosmtpd on 127.0.0.1, ports 2525 and 25, each message into a maildir ----
listening() { ss -Hltn "sport = :$1" | grep -q .; }
# SMTP and tax authority stand-ins started from another checkout serve that checkout's folders
for pid in $(pgrep -f "aiosmtpd.handlers.Mailbox|at_services.py serve" || true); do
  tr '\0' ' ' <"/proc/$pid/cmdline" 2>/dev/null | grep -qF "$ROOT/stubs/" || { kill "$pid"; sleep 1; }
done
mkdir -p "$RUN/maildir/cur" "$RUN/maildir/new" "$RUN/maildir/tmp"
for port in 2525 25; do
  if ! listening "$port"; then
    say "starting SMTP on 127.0.0.1:$port (maildir $RUN/maildir)"
    (setsid /usr/bin/python3 -m aiosmtpd -n -l "127.0.0.1:$port" -c aiosmtpd.handlers.Mailbox "$RUN/maildir" \
      >"$RUN/smtp-$port.log" 2>&1 &)
  fi
done
for i in $(seq 30); do listening 2525 && listening 25 && break; sleep 0.5; done

# --- Printing: CUPS with the cups-pdf queue PDF; each printout lands as a PDF in ~/PDF --------
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
  say "starting CUPS"
  (setsid cupsd >&2 &)
  for i in $(seq 30); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.5; done
fi
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd >&2
mkdir -p "$HOME/PDF"

# --- Tax authority's services stand-in: HTTPS on 127.0.0.1:722/422/701/401 for the host of
# SaftPt's ATHost setting; certificates made once, the test CA made trusted by Mono ----------
AT="$RUN/at"
AT_HOST="$(grep -A1 'name="ATHost"' "$ROOT/002_SaftPt/src/App.config" | sed -n 's:.*<value>\(.*\)</value>.*:\1:p')"
if [ "$(cat "$AT/host" 2>/dev/null)" != "$AT_HOST" ]; then
  say "making the stand-in's certificates for $AT_HOST in $AT"
  /usr/bin/python3 "$ROOT/stubs/at/at_services.py" certs "$AT_HOST" "$AT"
  echo "$AT_HOST" > "$AT/host"
  pkill -f "at_services.py serve" || true
fi
cert-sync --user "$AT/ca.crt" >/dev/null
if ! listening 722; then
  say "starting the tax authority's services stand-in"
  (setsid /usr/bin/python3 "$ROOT/stubs/at/at_services.py" serve "$AT" "$ROOT/stubs/at/users.txt" >"$RUN/at.log" 2>&1 &)
  for i in $(seq 30); do listening 722 && break; sleep 0.5; done
fi

# --- Scale simulator: the LD_PRELOAD helper that lets Mono's SerialPort open a pseudo-terminal
if [ ! -f "$RUN/libptyioctl.so" ] || [ "$ROOT/stubs/scale/ptyioctl.c" -nt "$RUN/libptyioctl.so" ]; then
  say "building $RUN/libptyioctl.so"
  gcc -shared -fPIC -O2 -o "$RUN/libptyioctl.so" "$ROOT/stubs/scale/ptyioctl.c" -ldl >&2
fi

# --- Environment -----------------------------------------------------------------------------
cat <<EOF
export DISPLAY=:99
export MONO_IOMAP=all
export ODBCSYSINI="$ROOT/odbc"
export ODBCINI="$ROOT/odbc/odbc.ini"
export TPVPC_DIR="$RUN/tpvpc"
export PTY_PRELOAD="$RUN/libptyioctl.so"
export MAILDIR="$RUN/maildir"
export SAFTPT_DIR="$RUN/at/client"
export PRINTOUTS="$HOME/PDF"
EOF
