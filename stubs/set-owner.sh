#!/usr/bin/env bash
# Stand-in for the device's Start/Settings/Owner Information: writes the owner's name into the
# coredll stand-in's registry (folder $COREDLL_REGISTRY, default $HOME/.coredll-registry) as
# HKCU\ControlPanel\Owner, binary value Owner: the name in UTF-16, padded with nulls to 72 bytes.
# Usage: bash stubs/set-owner.sh "Jane Doe"
set -e
key="${COREDLL_REGISTRY:-$HOME/.coredll-registry}/HKCU/ControlPanel/Owner"
mkdir -p "$key"
size=$(printf %s "$1" | iconv -f UTF-8 -t UTF-16LE | wc -c)
pad=$(( size < 72 ? 72 - size : 0 ))
{ printf '\003\000\000\000'; printf %s "$1" | iconv -f UTF-8 -t UTF-16LE; head -c "$pad" /dev/zero; } > "$key/Owner.value"
