#!/usr/bin/env bash
# Plain stand-in for the "Win2PDF" PDF printer (a printer driver, not rebuilt here).
#
#   bash stubs/win2pdf-printer.sh start   # configure the queue, start cupsd (as root)
#   bash stubs/win2pdf-printer.sh stop    # stop the cupsd started by "start"
#   bash stubs/win2pdf-printer.sh status
#
# Needs Debian's cups, printer-driver-cups-pdf and ghostscript. "start" makes a CUPS queue
# named Win2PDF on cups-pdf (the default printer), writing PDFs to $OUT, and sets cups-pdf's
# PostProcessing to win2pdf-printer-hook.sh, which moves each PDF to the path stored in the
# VB setting BriviRex\Win2PDF\PDFPostFileName (else PDFFileName) and deletes that setting,
# as the real driver does. An XPS file sent raw (a ZIP package holding FixedDocumentSequence) is
# turned into PostScript first by win2pdf-printer-xps.sh, a CUPS filter. cupsd runs in the background (no systemd); its PID is kept in
# $PIDFILE for "stop". Both verbs can be repeated.
set -euo pipefail

HERE=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
QUEUE=Win2PDF
OUT=/var/spool/cups-pdf/Win2PDF
STATE=/run/win2pdf-printer
PIDFILE=$STATE/cupsd.pid
CUPSD_LOG=$STATE/cupsd.log
HOOK=/usr/local/lib/win2pdf-printer/hook        # a copy: cups-pdf splits the command on spaces
CUPSPDF_CONF=/etc/cups/cups-pdf.conf
HOOK_CONF=/etc/cups/win2pdf-printer.conf
PPD=/usr/share/ppd/cups-pdf/CUPS-PDF_noopt.ppd

die() { echo "win2pdf-printer: $*" >&2; exit 1; }
scheduler_up() { lpstat -r 2>/dev/null | grep -q 'is running'; }
our_pid() { [ -s "$PIDFILE" ] && kill -0 "$(cat "$PIDFILE")" 2>/dev/null && cat "$PIDFILE"; }

configure_cups_pdf() {
    # Our keys replace any active ones; the block between the markers is rewritten each time.
    sed -i -E \
        -e '/^# BEGIN win2pdf-printer/,/^# END win2pdf-printer/d' \
        -e '/^[[:space:]]*(Out|TitlePref|Label|PostProcessing)([[:space:]]|$)/d' \
        "$CUPSPDF_CONF"
    cat >>"$CUPSPDF_CONF" <<EOF
# BEGIN win2pdf-printer (written by stubs/win2pdf-printer.sh)
Out $OUT
TitlePref 1
Label 2
UserUMask 0022
PostProcessing $HOOK
# END win2pdf-printer
EOF
    # Whose VB settings the hook reads: the user running "start" (the one who runs the tests).
    local home=$HOME
    if [ -n "${SUDO_USER:-}" ]; then home=$(getent passwd "$SUDO_USER" | cut -d: -f6); fi
    # The printer's installation creates its key HKCU\Software\BriviRex\Win2PDF for that user
    # (MAIL CONFIG writes its choices only into an existing key).
    mkdir -p "$home/.mono/registry/CurrentUser/software/brivirex/win2pdf"
    if [ -n "${SUDO_USER:-}" ]; then chown -R "$SUDO_USER": "$home/.mono"; fi
    cat >"$HOOK_CONF" <<EOF
# Read by $HOOK (written by stubs/win2pdf-printer.sh start).
REG_HOME=$home
LOG=/var/log/cups/win2pdf-hook.log
EOF
    install -D -m 0755 "$HERE/win2pdf-printer-hook.sh" "$HOOK"
    install -D -m 0755 "$HERE/win2pdf-printer-xps.sh" /usr/lib/cups/filter/win2pdf-xps
    echo 'application/vnd.ms-xpsdocument xps oxps string(0,<504B0304>)+contains(0,4096,"FixedDocumentSequence")' >/etc/cups/win2pdf-xps.types
    echo 'application/vnd.ms-xpsdocument application/postscript 33 win2pdf-xps' >/etc/cups/win2pdf-xps.convs
    mkdir -p "$OUT"
    chmod 1777 "$OUT"
}

start_cupsd() {
    if scheduler_up; then return 0; fi
    mkdir -p "$STATE" /run/cups /var/spool/cups/tmp /var/log/cups
    # -f keeps cupsd in the foreground so $! is its PID; setsid detaches it from our session.
    setsid cupsd -f >"$CUPSD_LOG" 2>&1 </dev/null &
    echo $! >"$PIDFILE"
    local i
    for i in $(seq 1 100); do
        scheduler_up && return 0
        kill -0 "$(cat "$PIDFILE")" 2>/dev/null || { cat "$CUPSD_LOG" >&2; die "cupsd exited"; }
        sleep 0.2
    done
    die "cupsd did not answer within 20 s (log: $CUPSD_LOG)"
}

add_queue() {
    local ppd=$PPD
    if [ ! -f "$ppd" ]; then
        ppd=$(find /usr/share/ppd /usr/share/cups/model -iname '*cups-pdf*noopt*.ppd*' 2>/dev/null | head -n1)
        [ -n "$ppd" ] || die "cups-pdf PPD not found (is printer-driver-cups-pdf installed?)"
    fi
    lpadmin -p "$QUEUE" -E -v cups-pdf:/ -P "$ppd" -o printer-error-policy=abort-job
    lpadmin -d "$QUEUE"
    cupsenable "$QUEUE" 2>/dev/null || true
    cupsaccept "$QUEUE" 2>/dev/null || true
    local i
    for i in $(seq 1 50); do
        lpstat -p "$QUEUE" >/dev/null 2>&1 && return 0
        sleep 0.2
    done
    die "queue $QUEUE not visible in lpstat"
}

case "${1:-}" in
start)
    [ "$(id -u)" -eq 0 ] || die "start must run as root"
    command -v cupsd >/dev/null && [ -x /usr/lib/cups/backend/cups-pdf ] ||
        die "needs: apt-get install -y cups printer-driver-cups-pdf ghostscript"
    configure_cups_pdf
    start_cupsd
    add_queue
    echo "win2pdf-printer: queue $QUEUE ready (default), PDFs in $OUT, cupsd pid $(our_pid || echo '(not ours)')"
    ;;
stop)
    if pid=$(our_pid); then
        kill "$pid" 2>/dev/null || true
        for _ in $(seq 1 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.2; done
        kill -0 "$pid" 2>/dev/null && kill -9 "$pid" 2>/dev/null || true
        echo "win2pdf-printer: cupsd $pid stopped"
    else
        echo "win2pdf-printer: no cupsd started by this script is running"
    fi
    rm -f "$PIDFILE"
    ;;
status)
    if pid=$(our_pid); then echo "cupsd pid $pid"; else echo "cupsd not started by this script"; fi
    lpstat -p -d 2>&1 || true
    ;;
*)
    echo "usage: bash $0 start|stop|status" >&2
    exit 2
    ;;
esac
