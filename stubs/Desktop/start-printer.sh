#!/bin/sh
# Stands in for the desktop's printer: a PDF printer (CUPS with Debian's cups-pdf driver) made the
# default queue "PDF", so the program's Print writes a PDF file instead of paper.
# Installs the two packages if missing, starts cupsd without systemd, and adds the queue.
# PDFs land in the printing user's $HOME/PDF (cups-pdf's "Out ${HOME}/PDF"), e.g. /root/PDF.
# Usage (as root): sh stubs/Desktop/start-printer.sh
set -e
if [ ! -x /usr/sbin/cupsd ] || [ ! -e /usr/lib/cups/backend/cups-pdf ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends cups printer-driver-cups-pdf
fi
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
    mkdir -p /run/cups
    /usr/sbin/cupsd
    for i in 1 2 3 4 5 6 7 8 9 10; do
        lpstat -r 2>/dev/null | grep -q "is running" && break
        sleep 1
    done
fi
if ! lpstat -p PDF >/dev/null 2>&1; then
    lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
fi
# Not shared, so the queue is listed once and not again as a network printer.
lpadmin -p PDF -o printer-is-shared=false
lpadmin -d PDF
lpstat -d
