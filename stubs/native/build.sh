#!/bin/sh
# Builds the native stand-ins of stubs/native (see the top comment of each .c file):
# libacrcloud_extr_windows.so (audio fingerprint extractor), libuser32.so (user32: DPI, hotkeys).
# Mono resolves a DllImport of "X.dll" to libX.so beside the assembly or on LD_LIBRARY_PATH.
set -e
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -o libacrcloud_extr_windows.so acrcloud_extr.c -lm
gcc -shared -fPIC -O2 -o libuser32.so user32.c
