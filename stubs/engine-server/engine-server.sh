#!/usr/bin/env bash
# Stand-in for the engine download server (the host of the video engine zip, which cannot be
# reached from this machine): serves the engine zip and its .sha256 locally over HTTPS.
#
# start [--bad-hash]  builds the zip from the ffmpeg.exe/ffprobe.exe stand-ins (stubs/ffmpeg),
#                     makes a local CA and a server certificate for the download host, trusts the
#                     CA machine-wide (system store and Mono's store), points the host at
#                     127.0.0.1 in /etc/hosts and serves both files on 127.0.0.1:443.
#                     --bad-hash writes a wrong digest, to test the mismatch path.
# stop                ends the server, removes the hosts line and the CA from the trust stores.
#
# Runs as root. State (CA key, certificates, served files, pid, log) lives in
# ${TMPDIR:-/tmp}/engine-server-stand-in, never in the repository.
set -euo pipefail

HOST="www.gyan.dev"
URL_PATH="ffmpeg/builds/ffmpeg-release-essentials.zip"
ZIP_TOP="ffmpeg-release-essentials"
LISTEN="127.0.0.1"
PORT=443
MARK="# engine-server-stand-in"
CA_NAME="engine-server-stand-in-ca"
CA_CN="Engine Server Stand-in Local CA"
CA_TRUSTED="/usr/local/share/ca-certificates/${CA_NAME}.crt"
HOSTS_FILE="/etc/hosts"
MONO_STORES=(/usr/share/.mono/certs/Trust /usr/share/.mono/new-certs/Trust)

SCRIPT_DIR="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
FFMPEG_STUB_DIR="$(cd "$SCRIPT_DIR/../ffmpeg" && pwd)"
FFMPEG_STUB_OUT="$FFMPEG_STUB_DIR/bin/Debug"
STATE="${TMPDIR:-/tmp}/engine-server-stand-in"
WWW="$STATE/www"
PIDFILE="$STATE/server.pid"
LOG="$STATE/server.log"

say() { echo "engine-server: $*"; }
die() { echo "engine-server: error: $*" >&2; exit 1; }

usage() {
    echo "usage: $0 start [--bad-hash] | stop" >&2
    exit 2
}

# --- server process -------------------------------------------------------------------------

# Prints the recorded pid if that process is still our openssl s_server.
server_pid() {
    [ -f "$PIDFILE" ] || return 1
    local pid
    pid="$(cat "$PIDFILE" 2>/dev/null || true)"
    [[ "$pid" =~ ^[0-9]+$ ]] || return 1
    [ -r "/proc/$pid/cmdline" ] || return 1
    tr '\0' ' ' < "/proc/$pid/cmdline" | grep -q "s_server" || return 1
    echo "$pid"
}

stop_server() {
    local pid
    if pid="$(server_pid)"; then
        kill "$pid" 2>/dev/null || true
        for _ in $(seq 1 50); do
            [ -d "/proc/$pid" ] || break
            sleep 0.1
        done
        [ -d "/proc/$pid" ] && kill -9 "$pid" 2>/dev/null || true
        say "server stopped (pid $pid)"
    else
        say "server not running"
    fi
    rm -f "$PIDFILE"
}

port_open() {
    (exec 3<>"/dev/tcp/$LISTEN/$PORT") 2>/dev/null
}

# --- hosts line -------------------------------------------------------------------------------

# /etc/hosts may be a bind mount, so it is rewritten in place rather than replaced.
remove_hosts_line() {
    if grep -qF -- "$MARK" "$HOSTS_FILE" 2>/dev/null; then
        local tmp
        tmp="$(mktemp)"
        grep -vF -- "$MARK" "$HOSTS_FILE" > "$tmp" || true
        cat "$tmp" > "$HOSTS_FILE"
        rm -f "$tmp"
        say "hosts line removed"
    else
        say "no hosts line to remove"
    fi
}

add_hosts_line() {
    remove_hosts_line > /dev/null
    if [ -s "$HOSTS_FILE" ] && [ -n "$(tail -c 1 "$HOSTS_FILE")" ]; then
        echo >> "$HOSTS_FILE"
    fi
    echo "$LISTEN $HOST $MARK" >> "$HOSTS_FILE"
    say "hosts: $HOST -> $LISTEN"
}

# --- certificates -----------------------------------------------------------------------------

make_certs() {
    local ca_key="$STATE/ca.key" ca_crt="$STATE/ca.crt"
    local srv_key="$STATE/server.key" srv_crt="$STATE/server.crt"
    if [ -s "$ca_key" ] && [ -s "$ca_crt" ] && [ -s "$srv_key" ] && [ -s "$srv_crt" ] &&
       openssl x509 -checkend 86400 -noout -in "$srv_crt" > /dev/null 2>&1 &&
       openssl verify -CAfile "$ca_crt" "$srv_crt" > /dev/null 2>&1; then
        say "reusing CA and certificate in $STATE"
        return
    fi
    openssl req -x509 -newkey rsa:2048 -nodes -sha256 -days 825 \
        -keyout "$ca_key" -out "$ca_crt" -subj "/CN=$CA_CN" \
        -addext "basicConstraints=critical,CA:TRUE" \
        -addext "keyUsage=critical,keyCertSign,cRLSign" > /dev/null 2>&1 \
        || die "could not make the CA"
    openssl req -newkey rsa:2048 -nodes -sha256 \
        -keyout "$srv_key" -out "$STATE/server.csr" -subj "/CN=$HOST" > /dev/null 2>&1 \
        || die "could not make the server key"
    cat > "$STATE/server.ext" <<EOF
basicConstraints=CA:FALSE
keyUsage=critical,digitalSignature,keyEncipherment
extendedKeyUsage=serverAuth
subjectAltName=DNS:$HOST
EOF
    openssl x509 -req -sha256 -days 825 -in "$STATE/server.csr" \
        -CA "$ca_crt" -CAkey "$ca_key" -CAcreateserial \
        -extfile "$STATE/server.ext" -out "$srv_crt" > /dev/null 2>&1 \
        || die "could not sign the server certificate"
    chmod 600 "$ca_key" "$srv_key"
    say "made CA and certificate for $HOST"
}

# Files in Mono's stores that hold our CA (found by its subject, so leftovers of an older CA of
# ours are found too). Both stores keep the subject readable in the file (DER .cer files, and
# PEM files with the subject written beside), so grep picks the candidates and openssl confirms.
mono_store_files() {
    local dir f
    for dir in "${MONO_STORES[@]}"; do
        [ -d "$dir" ] || continue
        { grep -laF -- "$CA_CN" "$dir"/* 2>/dev/null || true; } | while IFS= read -r f; do
            [ -f "$f" ] || continue
            if { openssl x509 -noout -subject -in "$f" 2>/dev/null ||
                 openssl x509 -inform DER -noout -subject -in "$f" 2>/dev/null; } |
               grep -qF "$CA_CN"; then
                echo "$f"
            fi
        done
    done
}

# Runs update-ca-certificates; its mono-keystore hook syncs Mono's store (cert-sync).
refresh_trust() {
    update-ca-certificates --fresh > "$STATE/update-ca.log" 2>&1 \
        || { cat "$STATE/update-ca.log" >&2; die "update-ca-certificates failed"; }
}

trust_ca() {
    command -v update-ca-certificates > /dev/null || die "update-ca-certificates missing (apt-get install ca-certificates)"
    if [ -f "$CA_TRUSTED" ] && cmp -s "$STATE/ca.crt" "$CA_TRUSTED" &&
       grep -qF "$(sed -n 2p "$STATE/ca.crt")" /etc/ssl/certs/ca-certificates.crt &&
       { [ ! -x /usr/bin/cert-sync ] || [ -n "$(mono_store_files)" ]; }; then
        say "CA already trusted"
        return
    fi
    mkdir -p "$(dirname "$CA_TRUSTED")"
    cp "$STATE/ca.crt" "$CA_TRUSTED"
    chmod 644 "$CA_TRUSTED"
    refresh_trust
    if [ -x /usr/bin/cert-sync ] && [ -z "$(mono_store_files)" ]; then
        # The hook did not run (ca-certificates-mono missing or hook failed): sync by hand.
        cert-sync /etc/ssl/certs/ca-certificates.crt > /dev/null 2>&1 || true
    fi
    if [ -x /usr/bin/cert-sync ] && [ -z "$(mono_store_files)" ]; then
        die "CA not found in Mono's store after update-ca-certificates"
    fi
    if [ -x /usr/bin/cert-sync ]; then
        say "CA trusted (system store and Mono's store)"
    else
        say "CA trusted (system store; Mono's cert-sync not installed)"
    fi
}

untrust_ca() {
    local changed=0
    if [ -f "$CA_TRUSTED" ]; then
        rm -f "$CA_TRUSTED"
        changed=1
    fi
    if [ "$changed" = 1 ] || grep -qF "$CA_CN" /etc/ssl/certs/ca-certificates.crt 2>/dev/null ||
       [ -n "$(ls /etc/ssl/certs/"$CA_NAME".pem 2>/dev/null)" ]; then
        mkdir -p "$STATE"
        refresh_trust
        changed=1
    fi
    # cert-sync drops certificates that left the bundle; whatever is left of ours is removed.
    local f left=0
    while IFS= read -r f; do
        [ -n "$f" ] || continue
        rm -f "$f"
        left=1
    done < <(mono_store_files)
    [ "$left" = 1 ] && changed=1
    if [ "$changed" = 1 ]; then
        say "CA removed from the trust stores"
    else
        say "CA was not trusted"
    fi
}

# --- served files -----------------------------------------------------------------------------

ensure_ffmpeg_stubs() {
    if [ -f "$FFMPEG_STUB_OUT/ffmpeg.exe" ] && [ -f "$FFMPEG_STUB_OUT/ffprobe.exe" ]; then
        return
    fi
    say "building the ffmpeg/ffprobe stand-ins"
    dotnet build "$FFMPEG_STUB_DIR" -nologo -v q > "$STATE/ffmpeg-build.log" 2>&1 \
        || { cat "$STATE/ffmpeg-build.log" >&2; die "dotnet build of $FFMPEG_STUB_DIR failed"; }
    [ -f "$FFMPEG_STUB_OUT/ffmpeg.exe" ] && [ -f "$FFMPEG_STUB_OUT/ffprobe.exe" ] \
        || die "ffmpeg.exe/ffprobe.exe not found in $FFMPEG_STUB_OUT after the build"
}

make_package() {
    local bad_hash="$1"
    local stage="$STATE/stage" zip="$WWW/$URL_PATH"
    rm -rf "$stage"
    mkdir -p "$stage/$ZIP_TOP/bin" "$(dirname "$zip")"
    cp "$FFMPEG_STUB_OUT/ffmpeg.exe" "$FFMPEG_STUB_OUT/ffprobe.exe" "$stage/$ZIP_TOP/bin/"
    rm -f "$zip.tmp"
    if command -v python3 > /dev/null; then
        (cd "$stage" && python3 -m zipfile -c "$zip.tmp" "$ZIP_TOP") || die "could not write the zip"
    elif command -v zip > /dev/null; then
        (cd "$stage" && zip -qr "$zip.tmp" "$ZIP_TOP") || die "could not write the zip"
    else
        die "neither python3 nor zip found"
    fi
    mv -f "$zip.tmp" "$zip"
    rm -rf "$stage"
    local digest
    digest="$(sha256sum "$zip" | cut -d' ' -f1)"
    if [ "$bad_hash" = 1 ]; then
        # A well-formed digest that is not the zip's: the digest of something else.
        digest="$(printf 'not the engine package' | sha256sum | cut -d' ' -f1)"
        say "sha256 file holds a WRONG digest (--bad-hash)"
    fi
    echo "$digest" > "$zip.sha256"
    say "package: $zip ($(stat -c %s "$zip") bytes)"
}

# --- commands ---------------------------------------------------------------------------------

cmd_start() {
    local bad_hash=0
    for arg in "$@"; do
        case "$arg" in
            --bad-hash) bad_hash=1 ;;
            *) usage ;;
        esac
    done
    [ "$(id -u)" = 0 ] || die "must run as root"
    command -v openssl > /dev/null || die "openssl missing (apt-get install openssl)"

    mkdir -p "$STATE" "$WWW"
    stop_server > /dev/null
    if port_open; then
        die "port $PORT on $LISTEN is already taken by another program"
    fi

    ensure_ffmpeg_stubs
    make_package "$bad_hash"
    make_certs
    trust_ca
    add_hosts_line

    (
        cd "$WWW"
        exec setsid openssl s_server -accept "$LISTEN:$PORT" \
            -cert "$STATE/server.crt" -key "$STATE/server.key" \
            -WWW -http_server_binmode -quiet < /dev/null > "$LOG" 2>&1
    ) &
    echo $! > "$PIDFILE"

    for _ in $(seq 1 100); do
        if port_open; then
            break
        fi
        [ -d "/proc/$(cat "$PIDFILE")" ] || { cat "$LOG" >&2; rm -f "$PIDFILE"; die "server exited at start"; }
        sleep 0.1
    done
    port_open || { cat "$LOG" >&2; die "server did not open port $PORT"; }
    say "serving https://$HOST/$URL_PATH (and .sha256) on $LISTEN:$PORT, pid $(cat "$PIDFILE")"
}

cmd_stop() {
    [ "$(id -u)" = 0 ] || die "must run as root"
    stop_server
    remove_hosts_line
    untrust_ca
}

case "${1:-}" in
    start) shift; cmd_start "$@" ;;
    stop) shift; [ $# = 0 ] || usage; cmd_stop ;;
    *) usage ;;
esac
