#!/bin/bash
# Installs what a new Debian machine lacks for building, running and testing the three programs,
# and starts the print server with a default PDF printer. Run as root.
set -e
export DEBIAN_FRONTEND=noninteractive
apt-get update -qq
apt-get install -y -qq mono-complete libmono-sqlite4.0-cil sqlite3 xvfb xauth x11-utils xdg-utils \
    cups printer-driver-cups-pdf poppler-utils xdotool chromium gcc > /dev/null
pgrep -x cupsd > /dev/null || /usr/sbin/cupsd
for i in $(seq 1 20); do lpstat -r > /dev/null 2>&1 && break; sleep 0.5; done
lpstat -p PDF > /dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF
