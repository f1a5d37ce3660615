#!/bin/sh
# Builds the native stand-ins of stubs/native (see the top comment of each .c file):
# libacrcloud_extr_windows.so (audio fingerprint extractor), libuser32.so (user32: DPI, hotkeys; needs libx11-dev).
# Mono resolves a DllImport of "X.dll" to libX.so beside the assembly or on LD_LIBRARY_PATH.
set -e
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -o libacrcloud_extr_windows.so acrcloud_extr.c -lm
gcc -shared -fPIC -O2 -o libuser32.so user32.c power.c -lX11 -lpthread
# power.c: the shutdown calls of SystemOperation (kernel32, advapi32; ExitWindowsEx above in libuser32.so).
gcc -shared -fPIC -O2 -o libkernel32.so power.c
gcc -shared -fPIC -O2 -o libadvapi32.so power.c
