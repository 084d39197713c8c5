#!/usr/bin/env bash
# Runs a command (the program or its tests) in a network namespace of its own, never on this
# machine's network. Its one link, a veth pair, leads to a second namespace where the device
# stand-in plays three devices: 198.51.100.1/24 is the program's side, 198.51.100.2/24 the device's.
# Starts Xvfb when there is no DISPLAY, sets BROWSER=echo unless BROWSER is set, and removes all it
# made on exit. Run as root, after `dotnet build`: bash stubs/netns.sh COMMAND [ARG...]
set -eu
here=$(cd "$(dirname "$0")" && pwd)
app=ipscan-app-$$
dev=ipscan-dev-$$

cleanup() {
    kill $(ip netns pids $app 2>/dev/null) $(ip netns pids $dev 2>/dev/null) 2>/dev/null || true
    wait
    ip netns del $app 2>/dev/null || true
    ip netns del $dev 2>/dev/null || true
}
trap cleanup EXIT

ip netns add $app
ip netns add $dev
ip link add va$$ type veth peer name vd$$
ip link set va$$ netns $app
ip link set vd$$ netns $dev
ip -n $app addr add 198.51.100.1/24 dev va$$
ip -n $dev addr add 198.51.100.2/24 dev vd$$
ip -n $app link set va$$ up
ip -n $dev link set vd$$ up
ip -n $app link set lo up
ip -n $dev link set lo up

ip netns exec $dev mono "$here/bin/Debug/net48/DeviceStandIn.exe" \
    7,198.51.100.2,255.255.255.0,00-1A-2B-3C-4D-5E \
    9,198.51.100.3,255.255.255.0,0A-BC-DE-F0-12-34 \
    9,198.51.100.3,255.255.255.0,0A-BC-DE-F0-12-34 &

if [ -z "${DISPLAY:-}" ]; then
    coproc XVFB { ip netns exec $app Xvfb -displayfd 1 -nolisten tcp -noreset 2>/dev/null; }
    read -r n <&"${XVFB[0]}"
    export DISPLAY=:$n
fi
export BROWSER=${BROWSER:-echo}

ip netns exec $app "$@"
