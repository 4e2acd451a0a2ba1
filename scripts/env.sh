# Sourced by scripts/test.sh and scripts/start.sh: installs the Debian packages the programs need on
# Linux, and starts what they use here: a display (Xvfb, when there is none), the SQL Server Express
# stand-in and the download-server stand-in, with the variables that lead the programs to them.
ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
RUN=$ROOT/.run
mkdir -p "$RUN"
STARTED=()

if ! command -v mono >/dev/null || ! command -v Xvfb >/dev/null || ! command -v xwininfo >/dev/null || ! dpkg -s gss-ntlmssp >/dev/null 2>&1; then
    apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb x11-utils gss-ntlmssp >/dev/null
fi

build() {
    for project in tests/Tests.vbproj stubs/SqlServerExpress stubs/DownloadServer stubs/SetupStandIn; do
        dotnet build -nologo -v q "$ROOT/$project" || return 1
    done
}

start_standins() {
    export MONO_IOMAP=all
    export MONO_REGISTRY_PATH=$RUN/registry
    export NTLM_USER_FILE=$RUN/ntlm_user
    export http_proxy=http://127.0.0.1:8765
    export PATH=$ROOT/stubs/commands:$PATH
    echo "WORKGROUP:$(whoami):stand-in" > "$NTLM_USER_FILE"
    if [ -z "${DISPLAY:-}" ]; then
        export DISPLAY=:99
        if [ ! -e /tmp/.X11-unix/X99 ]; then
            Xvfb :99 -screen 0 1280x1024x24 </dev/null >"$RUN/xvfb.log" 2>&1 & STARTED+=($!)
        fi
    fi
    if ! pgrep -f SqlServerExpress.exe >/dev/null; then
        mono "$ROOT/stubs/SqlServerExpress/bin/Debug/SqlServerExpress.exe" "$RUN/sqldata" </dev/null >"$RUN/sqlserver.log" 2>&1 & STARTED+=($!)
    fi
    if ! pgrep -f DownloadServer.exe >/dev/null; then
        mono "$ROOT/stubs/DownloadServer/bin/Debug/DownloadServer.exe" 8765 "$ROOT/stubs/downloads" </dev/null >"$RUN/downloadserver.log" 2>&1 & STARTED+=($!)
    fi
    sleep 2
}
