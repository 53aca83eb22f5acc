#!/usr/bin/env bash
# Builds Security and runs its tests on a clean checkout: installs what it lacks (Debian's
# mono-complete, xvfb, openbox, cups, printer-driver-cups-pdf, fp-utils, xchm), builds Security.sln, starts the
# stand-ins the tests talk to, runs each test of tests/*/bin/*.Tests.dll in an xunit.runner.console of its own under
# Mono on the desktop stand-in (stubs/desktop.sh: Xvfb and openbox), and ends with
# "N passed, N failed". The runner is copied beside the programs in bin/, so that the tests, like
# the programs, find the programs beside Application.StartupPath.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v openbox >/dev/null || ! command -v cupsd >/dev/null || ! command -v chmcmd >/dev/null || ! command -v xchm >/dev/null; then
  apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-complete xvfb openbox cups printer-driver-cups-pdf fp-utils xchm >/dev/null || exit 1
fi
dotnet build Security.sln -nologo -v q -clp:ErrorsOnly || exit 1
mkdir -p .run
cp ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/* bin/
# Mono's LDAP client can throw on a reader thread of its own after a search has ended; keep
# such a thread's exception from ending the whole test run.
sed -i 's#<runtime>#<runtime><legacyUnhandledExceptionPolicy enabled="1"/>#' bin/xunit.console.exe.config
source stubs/start-stand-ins.sh
passed=0; failed=0
# Each test runs in a runner of its own: its file bears its class's name, and a test that runs
# nothing fails. Mono can abort a whole runner while an LDAP reader thread is aborted
# (mono/mono#20181), more often on a busy machine; then no results were written, and the test runs
# again, up to three times in all, after the service hosts that the aborted run had started are
# stopped.
for file in $(grep -lE '<Fact|\[Fact' tests/*/*.vb tests/*/*.cs); do
  project=$(basename "$(dirname "$file")"); class=$(basename "${file%.*}")
  for test in $(awk '/<Fact>|\[Fact\]/{f=1} f && match($0,/(Sub|void|Task) [A-Za-z0-9_]+\(/){s=substr($0,RSTART,RLENGTH-1); sub(/.* /,"",s); print s; f=0}' "$file"); do
    xml=".run/$project.$class.$test.xml"
    for try in 1 2 3; do
      rm -f "$xml"
      stubs/desktop.sh mono bin/xunit.console.exe "tests/$project/bin/$project.dll" -method "*.$class.$test" -parallel none -nologo -xml "$xml"
      [ -f "$xml" ] && break
      echo "the runner ended without results ($class.$test, run $try)"
      pkill -f ServiceControl.exe
    done
    read -r p f < <(python3 -c "import sys,xml.etree.ElementTree as E;a=E.parse(sys.argv[1]).getroot().find('assembly');print(a.get('passed'),int(a.get('failed'))+int(a.get('errors') or 0)+(a.get('total')=='0'))" "$xml" 2>/dev/null || echo "0 1")
    passed=$((passed + p)); failed=$((failed + f))
  done
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
