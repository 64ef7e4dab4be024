#!/bin/sh
# A print queue for ExportPrintTests: under Mono, printing (to the preview or to a file) needs an
# installed CUPS printer with a PPD. Pages printed to it go nowhere. Needs the apt packages
# cups-daemon, cups-client and cups-ppdc; run as root before the tests.
set -e
lpstat -r 2>/dev/null | grep -q "is running" || cupsd
for i in 1 2 3 4 5 6 7 8 9 10; do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 1; done
ppdc -d /tmp/3DTopography-ppd /usr/share/cups/drv/sample.drv
lpadmin -p Preview -E -v ipp://localhost/printers/none -P /tmp/3DTopography-ppd/generic.ppd -o printer-error-policy=abort-job
lpadmin -d Preview
