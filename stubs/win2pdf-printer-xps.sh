#!/usr/bin/env bash
# CUPS filter of the "Win2PDF" stand-in printer (see win2pdf-printer.sh): an XPS document sent to
# the printer raw, as the real driver takes it, becomes PostScript (text kept as text) through
# Debian's xpstops (libgxps-utils), which cups-pdf then makes into the PDF. Called by CUPS as:
# filter JOB USER TITLE COPIES OPTIONS [FILE]; the XPS is FILE or standard input, the PostScript
# goes to standard output.
set -eu
tmp=$(mktemp -d)
trap 'rm -rf "$tmp"' EXIT
if [ -n "${6:-}" ]; then cp "$6" "$tmp/in.xps"; else cat >"$tmp/in.xps"; fi
xpstops "$tmp/in.xps" "$tmp/out.ps" >&2
cat "$tmp/out.ps"
