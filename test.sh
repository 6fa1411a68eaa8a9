#!/bin/bash
# One command on a clean checkout: installs what is missing, starts MariaDB on 127.0.0.1,
# loads the schema (db/), builds the program with its stand-ins and runs the tests.
set -e
cd "$(dirname "$0")"
export DEBIAN_FRONTEND=noninteractive MONO_IOMAP=all
need=""
for p in mono-complete mariadb-server xvfb xdg-utils locales openssl poppler-utils cups cups-client printer-driver-cups-pdf xdotool; do dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"; done
if [ -n "$need" ]; then apt-get update -q && apt-get install -y -q $need >/dev/null; fi
# The program runs in Spanish (Peru): dd/MM/yyyy dates and UTF-8 text.
if ! locale -a 2>/dev/null | grep -qi '^es_PE.utf8$'; then
  sed -i 's/^# *es_PE.UTF-8 UTF-8/es_PE.UTF-8 UTF-8/' /etc/locale.gen && locale-gen >/dev/null
fi
# The code names some tables in upper case (TBL_EMPRESA...), as on its Windows servers:
# table names are kept in lower case and compared so.
# TLS is on, as CambiarPassword connects with SslMode=Required.
cnf=/etc/mysql/mariadb.conf.d/99-ralralio.cnf
ssl=/etc/mysql/ralralio-ssl
if [ ! -f "$ssl/cert.pem" ]; then
  mkdir -p "$ssl"
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=127.0.0.1 -keyout "$ssl/key.pem" -out "$ssl/cert.pem" >/dev/null 2>&1
  chown -R mysql:mysql "$ssl"
fi
want=$(printf '[mysqld]\nlower_case_table_names=1\nssl-cert=%s/cert.pem\nssl-key=%s/key.pem' "$ssl" "$ssl")
if [ "$(cat "$cnf" 2>/dev/null)" != "$want" ]; then
  echo "$want" > "$cnf"
  mysqladmin -uroot shutdown >/dev/null 2>&1 || true; sleep 2
fi
if ! mysqladmin -uroot status >/dev/null 2>&1; then
  service mariadb start >/dev/null 2>&1 || { (mysqld_safe >/dev/null 2>&1 &); }
  for i in $(seq 1 30); do mysqladmin -uroot status >/dev/null 2>&1 && break; sleep 1; done
fi
db/load.sh
# The printer host: CUPS with the queue PDF (cups-pdf, writes each job as a PDF under ~/PDF), the
# default printer that the program lists (PrinterSettings.InstalledPrinters reads CUPS under Mono).
LC_ALL=C lpstat -r 2>/dev/null | grep -qx "scheduler is running" || service cups start >/dev/null 2>&1 || cupsd
for i in $(seq 1 15); do LC_ALL=C lpstat -r 2>/dev/null | grep -qx "scheduler is running" && break; sleep 1; done
lpstat -v PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null
lpadmin -d PDF
dotnet build tests/RalraLio.Tests/RalraLio.Tests.vbproj -nologo -v q -clp:NoSummary\;ErrorsOnly
if [ -z "$DISPLAY" ]; then
  pgrep -f "Xvfb :99" >/dev/null || (Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &)
  export DISPLAY=:99; sleep 1
fi
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
# The program keeps its session in shared modules, so each test class runs in its own process.
: > /tmp/ralralio-tests.log
total=0; failed=0; skipped=0; rc=0
for f in tests/RalraLio.Tests/*Tests.vb; do
  cls=RalraLio.Tests.$(basename "$f" .vb)
  set +e
  LANG=${RALRALIO_LANG:-es_PE.UTF-8} timeout 1200 mono "$runner" tests/RalraLio.Tests/bin/Debug/net48/RalraLio.Tests.dll \
    -class "$cls" -noshadow -parallel none > /tmp/ralralio-class.log 2>&1
  r=$?
  set -e
  cat /tmp/ralralio-class.log >> /tmp/ralralio-tests.log
  grep -aE "\[FAIL\]|Total: " /tmp/ralralio-class.log || true
  line=$(grep -aE "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+" /tmp/ralralio-class.log | tail -1)
  if [ -z "$line" ]; then echo "$cls: the runner ended without a summary (exit $r)"; failed=$((failed + 1)); rc=1; continue; fi
  t=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$line"); e=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$line")
  x=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$line"); k=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$line")
  total=$((total + t)); failed=$((failed + x + e)); skipped=$((skipped + k))
  [ $r -eq 0 ] || rc=1
done
echo "$((total - failed - skipped)) passed, $failed failed"
exit $rc
