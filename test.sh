#!/bin/bash
# Installs what is missing (Debian packages), builds everything and runs all tests under Xvfb.
set -e
cd "$(dirname "$0")"
need=""
for p in mono-complete xvfb xauth gcc firebird3.0-server-core libfbclient2 firebird3.0-utils; do
    dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
bash build.sh
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
export MONO_IOMAP=all
# The tests write Mono's registry (under $HOME/.mono) and a work tree of their own.
export HOME="$(mktemp -d)"
passed=0; failed=0
for t in bin/*.Tests.dll; do
    # Mono now and then hangs unloading the runner's app domain after the last test (seen here):
    # such a run is stopped and run once more.
    for try in 1 2; do
        out="$(timeout 300 xvfb-run -a mono "$runner" "$t" -parallel none -noshadow 2>&1)" || true
        echo "$out" | grep -q "Total: " && break
    done
    echo "$out"
    total=$(echo "$out" | sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p')
    [ -n "$total" ] || { echo "$t: no result"; failed=$((failed + 1)); continue; }
    set -- $total
    passed=$((passed + $1 - $2 - $3 - $4)); failed=$((failed + $2 + $3))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
