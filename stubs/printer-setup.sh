#!/usr/bin/env bash
# Stand-in for the default printer (this machine has no real one): Debian's CUPS with the
# cups-pdf virtual printer "PDF" set as the default destination. Every page that ScadaViewer
# prints lands as a PDF file in ~/PDF. Needs the packages cups and printer-driver-cups-pdf.
set -e
pgrep -x cupsd >/dev/null || cupsd
for _ in $(seq 1 40); do lpstat -r >/dev/null 2>&1 && break; sleep 0.25; done
lpadmin -p PDF -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd -E
lpadmin -d PDF
