#!/bin/bash
# Makes sure a default printer exists: starts cupsd when it is not running and adds a queue "PDF"
# on the cups-pdf backend (it writes each job as a PDF file) when there is no default queue.
# GraphicDocument sets up its pages from New PageSettings(), which needs an installed printer.
set -e
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
  (cupsd || /usr/sbin/cupsd) >/dev/null 2>&1 || true
  for i in $(seq 1 50); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.1; done
fi
if ! lpstat -d 2>/dev/null | grep -q "system default destination:"; then
  lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
  lpadmin -d PDF
fi
