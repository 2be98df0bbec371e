#!/usr/bin/env bash
# Starts the stand-ins, then the uploader (under Xvfb where there is no display), in a network
# namespace of their own where only loopback exists.
set -eu
cd "$(dirname "$0")"
export MONO_IOMAP=all
if [ -z "${IN_NETNS:-}" ]; then
  dotnet build omne.slnx -v q -nologo >/dev/null
  IN_NETNS=1 exec unshare -n bash -c 'ip link set lo up && bash start.sh'
fi
app=nest_file_uploader.nsNest_Net/src/bin/Debug/net48
out=stubs/StandIns/out; mkdir -p $out
mono stubs/StandIns/bin/Debug/net48/StandIns.exe $app/nestfileuploadernsNestNet.exe.config $out > $out/standins.txt &
trap "kill $!" EXIT INT TERM
until grep -q ready $out/standins.txt; do sleep 0.2; done
cd $app
if [ -n "${DISPLAY:-}" ]; then mono nestfileuploadernsNestNet.exe; else xvfb-run -a mono nestfileuploadernsNestNet.exe; fi
