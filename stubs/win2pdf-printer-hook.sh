#!/usr/bin/env bash
# cups-pdf PostProcessing hook of the "Win2PDF" stand-in printer (see win2pdf-printer.sh).
# Called by cups-pdf as: hook PDF_PATH USER_AS_DETERMINED USER_AS_GIVEN, with the job user's
# privileges, once the PDF has been written to the Out folder.
#
# It does what the real Win2PDF driver does with its VB settings
# (SaveSetting "BriviRex", "Win2PDF", name, value; under Mono:
# ~/.mono/registry/CurrentUser/software/vb and vba program settings/brivirex/win2pdf/values.xml):
#   PDFPostFileName (else PDFFileName) names where the PDF goes; the PDF is moved there and
#   then the value is deleted. The program's wait loop watches PDFPostFileName disappear.
#   With neither value the PDF stays in the Out folder. A print-to-file copy named like the
#   target with the extension .pdfs is removed.
set -u
umask 022
pdf=${1:-}
user=${2:-}
conf=/etc/cups/win2pdf-printer.conf
REG_HOME=
LOG=/var/log/cups/win2pdf-hook.log
# shellcheck disable=SC1090
[ -r "$conf" ] && . "$conf"
log() { { echo "$(date '+%F %T') $*" >>"$LOG"; } 2>/dev/null || true; }

[ -n "$pdf" ] && [ -f "$pdf" ] || { log "no PDF given ($*)"; exit 0; }
if [ -z "$REG_HOME" ] && [ -n "$user" ]; then
    REG_HOME=$(getent passwd "$user" | cut -d: -f6)
fi
values="$REG_HOME/.mono/registry/CurrentUser/software/vb and vba program settings/brivirex/win2pdf/values.xml"
if [ -z "$REG_HOME" ] || [ ! -f "$values" ]; then
    log "$pdf: no settings file ($values), left in place"
    exit 0
fi

# The text of value NAME in the settings file, XML entities undone ("" when absent).
read_value() {
    tr '\n' ' ' <"$values" | sed -n "s/.*<value name=\"$1\"[^>]*>\([^<]*\)<\/value>.*/\1/p" |
        sed "s/&lt;/</g; s/&gt;/>/g; s/&quot;/\"/g; s/&apos;/'/g; s/&amp;/\\&/g"
}

# Deletes value NAME from the settings file (a temp file renamed over it).
delete_setting() {
    local tmp
    tmp=$(mktemp "$(dirname "$values")/.values.XXXXXX") || return 1
    tr '\n' ' ' <"$values" | sed "s/<value name=\"$1\"[^>]*>[^<]*<\/value>//" >"$tmp" && mv -f "$tmp" "$values"
}

name=PDFPostFileName
target=$(read_value "$name")
if [ -z "$target" ]; then
    name=PDFFileName
    target=$(read_value "$name")
fi
if [ -z "$target" ]; then
    log "$pdf: no PDFPostFileName/PDFFileName, left in place"
    exit 0
fi
# Settings written on Windows may use backslashes; Mono's MONO_IOMAP does not apply here.
case "$target" in *\\*) target=${target//\\//} ;; esac

dir=$(dirname "$target")
mkdir -p "$dir" 2>/dev/null
# Copy beside the target then rename, so the target never exists half written.
tmp="$dir/.$(basename "$target").win2pdf-tmp.$$"
if cp -f "$pdf" "$tmp" && mv -f "$tmp" "$target"; then
    rm -f "$pdf"
    # A program that printed to file as TARGET.pdfs asked for this PDF; Mono wrote PostScript there.
    rm -f "${target%.*}.pdfs"
    log "$pdf -> $target ($name)"
else
    rm -f "$tmp"
    log "$pdf: could not write $target ($name), left in place"
fi
# Cleared even when the copy failed, so a waiting program does not hang forever.
delete_setting "$name" || log "could not delete $name from $values"
exit 0
