#!/usr/bin/env bash
# Stand-in for a Windows machine with BricsCAD V20 64bit and AutoCAD 2019 installed: copies this
# folder's registry (Mono's format), home and BricsCAD folder to a fresh temporary folder, points
# Mono's registry at the copy and starts the built FindCAD.exe there with the arguments given.
# Needs DISPLAY (Xvfb); the copy stays for the results to be read, and FINDCAD_COPY=<copy> starts
# the program on that copy again (for -U after an install).
here=$(cd "$(dirname "$0")" && pwd)
copy=$FINDCAD_COPY
if [ -z "$copy" ]; then
  copy=$(mktemp -d)
  cp -a "$here/registry" "$here/home" "$here/BricsCAD" "$copy"
  sed -i "s#STUBROOT#$copy#" "$copy/registry/LocalMachine/software/bricsys/bricscad/v20x64/en_us/values.xml"
fi
echo "stand-in copy: $copy"
MONO_REGISTRY_PATH="$copy/registry" HOME="$copy/home" MONO_IOMAP=all mono "$here/../src/bin/Debug/net48/FindCAD.exe" "$@"
