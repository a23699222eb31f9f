#!/usr/bin/env bash
# Builds the stand-ins for the Windows DLLs our code P/Invokes (user32.c, kernel32.c) into shared
# libraries that Mono's DllImport finds beside the assembly that declares the import (or on
# LD_LIBRARY_PATH): "user32.dll" -> libuser32.so, "kernel32" -> libkernel32.so, "Kernel32" -> Kernel32
# (file names are case-sensitive here; Mono tries the name as written first, and MSBuild would copy
# only one of libkernel32.so and libKernel32.so). "kernel32.dll" is taken by Mono's own dllmap in
# /etc/mono/config, which sends all of it to __Internal: the assembly declaring it needs a dllmap
# of its own, <dllmap dll="kernel32.dll" target="libkernel32.so" /> in its .dll.config / .exe.config.
# Usage: build.sh [output folder]   (default: stubs/native/bin)
set -euo pipefail
src=$(cd "$(dirname "$0")" && pwd)
out=${1:-$src/bin}
mkdir -p "$out"
gcc -shared -fPIC -O2 -Wall -o "$out/libuser32.so" "$src/user32.c"
gcc -shared -fPIC -O2 -Wall -o "$out/libkernel32.so" "$src/kernel32.c" -ldl
cp -f "$out/libkernel32.so" "$out/Kernel32"
