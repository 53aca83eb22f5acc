# Starts the stand-ins that the tests and the programs talk to (sourced by test.sh and the
# README's start commands); each is started once and found running the next time.
root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
bash "$root/stubs/samba/start.sh" || return 1 2>/dev/null || exit 1
bash "$root/stubs/netapi32/build.sh" || return 1 2>/dev/null || exit 1
export LD_LIBRARY_PATH="$root/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
