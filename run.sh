#!/usr/bin/env bash
# ./run.sh test     installs what is missing, builds the library, the example and the tests, runs the tests
# ./run.sh example  builds and starts the example window (under xvfb-run when there is no display)
set -euo pipefail
cd "$(dirname "$0")"

need=()
for p in mono-devel libmono-system-windows-forms4.0-cil libgdiplus xvfb openbox gcc; do
    dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y "${need[@]}"
fi
export MONO_IOMAP=all

case "${1:-test}" in
test)
    dotnet build example/GunaUI.Example -nologo -v q
    dotnet build tests/GunaUI.Tests -nologo -v q
    packages=$(dotnet nuget locals global-packages --list | sed 's/^[^:]*: *//')
    set +e
    xvfb-run -a sh -c 'openbox >/dev/null 2>&1 & sleep 1; exec mono "$@"' sh "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
        tests/GunaUI.Tests/bin/Debug/net48/GunaUI.Tests.dll -noshadow | tee /tmp/gunaui-tests.log
    rc=${PIPESTATUS[0]}
    set -e
    # The runner's summary as the plain closing line: "N passed, N failed".
    grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' /tmp/gunaui-tests.log | tail -1 |
        awk -F'[:,] *' '{ printf "xunit: %d passed, %d failed, %d skipped\n", $2-$4-$6-$8, $4+$6, $8 }'
    exit "$rc"
    ;;
example)
    dotnet build example/GunaUI.Example -nologo -v q
    exe=example/GunaUI.Example/bin/Debug/net48/GunaUI.Example.exe
    if [ -n "${DISPLAY:-}" ]; then mono "$exe"; else xvfb-run -a -s "-screen 0 1280x900x24" sh -c 'openbox & exec mono "$0"' "$exe"; fi
    ;;
*)
    echo "usage: $0 test|example" >&2; exit 2
    ;;
esac
