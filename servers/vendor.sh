#!/usr/bin/env bash
# Builds and starts, in the background, the stand-in for the vendor's web services (stubs/VendorServices) on
# 127.0.0.1:8089. Called by servers/start.sh; does nothing when something already answers on that port.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
run=${FTPSM_RUN:-/tmp/ftpsm-servers}
url=http://127.0.0.1:8089/
mkdir -p "$run"
if curl -s -o /dev/null "$url"; then
  exit 0
fi
dotnet build "$here/../stubs/VendorServices/VendorServices.vbproj" -c Release -o "$run/vendor" -nologo -v q >"$run/vendor-build.log" 2>&1 \
  || { cat "$run/vendor-build.log" >&2; exit 1; }
nohup mono "$run/vendor/VendorServices.exe" >"$run/vendor.log" 2>&1 </dev/null &
echo $! >"$run/vendor.pid"
for _ in $(seq 50); do
  if curl -s -o /dev/null "$url"; then
    exit 0
  fi
  sleep 0.2
done
echo "the vendor services stand-in did not start; see $run/vendor.log" >&2
exit 1
