# evrilix.ListLabel23.AdhocDesign.Web: the designer's GetServerParameters lists the paper sizes of the default printer
# (Mono reads them through CUPS). A private CUPS server on the socket /tmp/cups022/cups.sock with one queue printing to
# /dev/null serves; only the 022 host is pointed at it (CUPS_SERVER), so the other parts still see no printer.
if ! command -v cupsd >/dev/null || ! command -v lpadmin >/dev/null; then
  apt-get install -y -qq --no-install-recommends cups >/dev/null 2>&1 ||
    { apt-get update -qq && apt-get install -y -qq --no-install-recommends cups >/dev/null; } || true
fi
d=/tmp/cups022
if command -v cupsd >/dev/null && ! CUPS_SERVER=$d/cups.sock lpstat -r 2>/dev/null | grep -q "is running"; then
  mkdir -p $d/root/ppd $d/spool/tmp $d/cache $d/state $d/log
  printf '%s\n' "Listen $d/cups.sock" 'LogLevel warn' '<Location />' 'Order allow,deny' 'Allow all' '</Location>' \
    '<Location /admin>' 'Order allow,deny' 'Allow all' '</Location>' '<Policy default>' '<Limit All>' 'Order deny,allow' \
    '</Limit>' '</Policy>' > $d/cupsd.conf
  printf '%s\n' "ServerRoot $d/root" "RequestRoot $d/spool" "TempDir $d/spool/tmp" "CacheDir $d/cache" \
    "StateDir $d/state" "ErrorLog $d/log/error_log" "AccessLog $d/log/access_log" "PageLog $d/log/page_log" \
    'FileDevice Yes' > $d/cups-files.conf
  chmod -R 777 $d
  cupsd -c $d/cupsd.conf -s $d/cups-files.conf || true
  for i in $(seq 1 20); do CUPS_SERVER=$d/cups.sock lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.5; done
  CUPS_SERVER=$d/cups.sock lpadmin -p AdhocPrinter -E -v file:///dev/null -m drv:///sample.drv/generic.ppd >/dev/null 2>&1 || true
  CUPS_SERVER=$d/cups.sock lpadmin -d AdhocPrinter >/dev/null 2>&1 || true
fi
