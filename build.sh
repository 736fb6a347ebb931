#!/usr/bin/env bash
# HDD Observer's one build script.
#   ./build.sh test               installs what is missing, builds every project, runs every test
#   ./build.sh run [switches...]  builds, then starts the program (under Xvfb when there is no display)
set -euo pipefail
cd "$(dirname "$0")"
root=$(pwd)

install_missing() {
    local missing=()
    command -v mono >/dev/null || missing+=(mono-devel)
    [ -e /usr/lib/mono/4.5/System.Windows.Forms.dll ] || missing+=(libmono-system-windows-forms4.0-cil)
    command -v xvfb-run >/dev/null || missing+=(xvfb)
    command -v xauth >/dev/null || missing+=(xauth)
    command -v gcc >/dev/null || missing+=(gcc)
    # trayer: a tray host on the tests' display, where Mono docks the tray icons as on a desktop.
    command -v trayer >/dev/null || missing+=(trayer)
    # libXss.so.1: stubs/win32 opens it at run time for the user's idle time.
    dpkg -s libxss1 >/dev/null 2>&1 || missing+=(libxss1)
    if [ ${#missing[@]} -gt 0 ]; then
        apt-get update -qq
        DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${missing[@]}" >/dev/null
    fi
}

build() {
    # stubs/win32: the stand-in Windows DLLs; Core copies it and its disk images beside the assemblies.
    mkdir -p stubs/win32/bin
    gcc -shared -fPIC -O2 -Wall -o stubs/win32/bin/libwin32.so stubs/win32/win32.c -ldl
    # stubs/defrag: the stand-in defragmentation engine; Core copies it beside the assemblies.
    mkdir -p stubs/defrag/bin
    gcc -shared -fPIC -O2 -Wall -o stubs/defrag/bin/libdefragengine.so stubs/defrag/defragengine.c
    dotnet build HDDObserver.slnx -nologo -v quiet -clp:ErrorsOnly
}

run_tests() {
    local runner total=0 failed=0 out line
    runner=$(find "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48" -name xunit.console.exe | head -1)
    export MONO_IOMAP=all MONO_REGISTRY_PATH HOME XDG_CONFIG_HOME TMPDIR
    MONO_REGISTRY_PATH=$(mktemp -d)
    # Mono keeps HKEY_CURRENT_USER under $HOME/.mono/registry and the app-data folder under
    # $XDG_CONFIG_HOME: the tests get both in the temporary folder as well, and TMPDIR, where
    # Mono's IPC channels make their sockets, so no other copy of the service answers them.
    HOME=$MONO_REGISTRY_PATH XDG_CONFIG_HOME=$MONO_REGISTRY_PATH/.config TMPDIR=$MONO_REGISTRY_PATH
    for dll in tests/*/bin/Debug/*.Tests.dll; do
        # -noshadow: the assemblies run from their folder, where Mono finds the native stand-ins.
        # A run that hangs is ended and, having printed no totals, counts as failed.
        out=$(timeout 600 xvfb-run -a sh -c 'trayer >/dev/null 2>&1 & sleep 1; mono "$0" "$1" -noshadow' "$runner" "$dll" 2>&1) || true
        echo "$out" | grep -E "\[FAIL\]|Total:|Exception|Assert" | head -60 || true
        line=$(echo "$out" | grep -oE "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+" | tail -1) || true
        if [ -z "$line" ]; then
            echo "$out" | tail -20
            failed=$((failed + 1))
            continue
        fi
        read -r t e f < <(echo "$line" | sed -E 's/Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+)/\1 \2 \3/')
        total=$((total + t))
        failed=$((failed + e + f))
    done
    rm -rf "$MONO_REGISTRY_PATH"
    echo "$((total - failed)) passed, $failed failed"
    [ "$failed" -eq 0 ]
}

case "${1:-test}" in
    test)
        install_missing
        build
        run_tests
        ;;
    run)
        shift
        install_missing
        build
        export MONO_IOMAP=all
        # The Disk Cleaner reads the user's temporary folder from TEMP, which Linux leaves unset.
        export TEMP="${TEMP:-${TMPDIR:-/tmp}}"
        # The stand-in of the news, version, statistics and licence servers (stubs/Servers) first.
        mono bin/HDDObserver.Servers.exe &
        server=$!
        trap 'kill "$server" 2>/dev/null || true' EXIT
        # As the setup does on Windows: the service is installed before the program's first start.
        reg=${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine/system/currentcontrolset/services/hdd\ observer\ service
        [ -d "$reg" ] || mono bin/HDDObserver.exe instserv
        if [ -z "${DISPLAY:-}" ]; then
            xvfb-run -a mono bin/HDDObserver.exe "$@"
        else
            mono bin/HDDObserver.exe "$@"
        fi
        ;;
    *)
        echo "usage: $0 test | run [switches...]" >&2
        exit 2
        ;;
esac
