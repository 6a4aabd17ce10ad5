#!/usr/bin/env bash
# Builds both parts and the stand-ins of stubs/ into one folder outside the source tree
# (the first argument, /tmp/ixnelia by default).
set -e
root=$(cd "$(dirname "$0")" && pwd)
out=${1:-/tmp/ixnelia}
mkdir -p "$out"
for project in IxneLiaUpdateAgent3/src/IxneLiaUpdateAgent3.vbproj \
               stubs/DistributionServer/DistributionServer.vbproj stubs/Word/Word.vbproj; do
  dotnet build -nologo -v q "$root/$project" -o "$out"
done
gcc -shared -fPIC -O2 -o "$out/libkernel32.so" "$root/stubs/kernel32/kernel32.c"
cp "$root/stubs/kernel32/IxneLiaSharedCode2.dll.config" "$out/"
gcc -O2 -o "$out/WINWORD" "$root/stubs/Word/winword.c"
