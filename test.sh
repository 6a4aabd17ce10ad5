#!/usr/bin/env bash
# Builds everything (build.sh), then runs the whole NUnit suite under Mono and Xvfb, with the
# stand-in distribution server serving TestData/DistributionServer on localhost.
set -e
root=$(cd "$(dirname "$0")" && pwd)
out=${1:-/tmp/ixnelia}
bash "$root/build.sh" "$out"
cd "$out"
export MONO_IOMAP=all
mono DistributionServer.exe "$out/TestData/DistributionServer" &
server=$!
trap 'kill $server' EXIT
sleep 2
xvfb-run -a nunit-console -nologo IxneLiaSharedCode2.dll IxneLiaUpdateAgent3.exe
