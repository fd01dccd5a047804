#!/bin/sh
# Stand-in for the Windows profile's registry keys that CyneDor opens
# (HKCU\Control Panel\Desktop and HKCU\Software\Microsoft\Windows\CurrentVersion\Run):
# creates them in Mono's registry.
r="$HOME/.mono/registry/CurrentUser"
mkdir -p "$r/control panel/desktop" "$r/software/microsoft/windows/currentversion/run"
