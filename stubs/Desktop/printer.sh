#!/usr/bin/env bash
# Stand-in for the label printer (a device): Debian's CUPS with its PDF printer (cups-pdf), which Mono's
# printing reaches through libcups; each printed job ends as a PDF in ~/PDF. Starts cupsd when it is not
# running and adds the printer "PDF" as the default the first time (as root: start.sh, .ci/run).
command -v cupsd >/dev/null || exit 0
lpstat -r 2>/dev/null | grep -q "is running" || /usr/sbin/cupsd
for i in $(seq 50); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.1; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd -E -o printer-is-shared=false 2>/dev/null
lpstat -d 2>/dev/null | grep -q ": PDF" || lpadmin -d PDF
