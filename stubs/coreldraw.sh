#!/usr/bin/env bash
# Stand-in for an installed and running CorelDRAW (2026 unless named). CorelDRAW is a host
# program and is not rebuilt: this registers its automation ProgID in the Mono registry and runs a
# process named CorelDRW from a CorelDRAW-like folder, so that CorelDatentransfer finds it.
#   coreldraw.sh start FOLDER [YEAR VERSION]   registers CorelDRAW.Application.VERSION, starts the
#                                              process under FOLDER, prints its id
#   coreldraw.sh stop PID                      ends that process
# The registry is the one MONO_REGISTRY_PATH names.
set -eu
case "${1:-}" in
start)
    : "${MONO_REGISTRY_PATH:?MONO_REGISTRY_PATH must name the Mono registry folder}"
    mkdir -p "$MONO_REGISTRY_PATH/ClassesRoot/coreldraw.application.${4:-27}"
    programs="$2/C:/Program Files/Corel/CorelDRAW Graphics Suite ${3:-2026}/Programs64"
    mkdir -p "$programs"
    cp "$(command -v sleep)" "$programs/CorelDRW"
    "$programs/CorelDRW" infinity >/dev/null 2>&1 &
    echo $!
    ;;
stop)
    kill "$2"
    ;;
*)
    echo "usage: $0 start FOLDER [YEAR VERSION] | stop PID" >&2
    exit 2
    ;;
esac
