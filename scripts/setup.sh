#!/bin/bash
# Installs what the program needs on Debian (Mono, Xvfb, the CUPS PDF printer, CJK fonts, the
# help viewer) and starts cupsd with a default PDF queue where they are missing.
set -e
need=""
for p in mono-complete xvfb cups printer-driver-cups-pdf fonts-wqy-microhei xdg-utils xchm; do
    dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
    (cupsd || /usr/sbin/cupsd) 2>/dev/null || true
    for i in $(seq 1 20); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.5; done
fi
if ! lpstat -p PDF >/dev/null 2>&1; then
    lpadmin -p PDF -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd -E
fi
lpadmin -d PDF
