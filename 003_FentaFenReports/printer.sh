#!/usr/bin/env bash
# Gives System.Drawing.Printing under Mono a printer: starts CUPS (package cups) if it is not
# running and adds a queue "Label" that prints to /dev/null, as the default printer. The report
# tests print through it with the framework's preview controller, so nothing leaves the machine.
set -euo pipefail
running() { lpstat -r 2>/dev/null | grep -qx "scheduler is running"; }
running || /usr/sbin/cupsd
for _ in $(seq 1 20); do running && break; sleep 0.5; done
# (lpadmin warns that printer drivers are deprecated; the generic PostScript one still serves.)
lpadmin -p Label -E -v file:///dev/null -m drv:///sample.drv/generic.ppd 2>/dev/null
lpadmin -d Label
