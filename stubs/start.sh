#!/bin/bash
# Stand-in for the Windows host that RENDANOR runs on. It prepares what every Windows machine has
# and starts the program, passing its arguments on:
#  - drive C: is the folder $HOME/drive_c, which holds C:'s files under their literal Windows
#    names (no MONO_IOMAP) and becomes the current folder, with reg.exe (stubs/reg) in it;
#  - an empty HOSTS file, C:\Windows\System32\drivers\etc\hosts, unless there is one;
#  - the Uninstall key in the registry ($MONO_REGISTRY_PATH when set);
#  - the link Temp/CitrixWorkspaceFullInstaller.exe in the user's local application data folder
#    ($HOME/.local/share), through which Mono starts the installer that the program writes to
#    the literal file name share\Temp\CitrixWorkspaceFullInstaller.exe in $HOME/.local;
#  - the program runs through a copy of mono-sgen named RENDANOR, so that its elevated copy
#    counts two instances, as on Windows.
# Root stands for the elevated user: the script refuses any other.
set -e
if [ "$(id -u)" != 0 ]; then
    echo "start.sh: run as root, who stands for the elevated Windows user" >&2
    exit 1
fi
root=$(cd "$(dirname "$0")/.." && pwd)
exe="$root/src/bin/Debug/net48/RENDANOR.exe"
[ -f "$exe" ] || dotnet build "$root/src" -nologo -v q >&2
drive_c="$HOME/drive_c"
data="${XDG_DATA_HOME:-$HOME/.local/share}"
mkdir -p "$drive_c" "$HOME/Desktop" "$data/Temp"
cd "$drive_c"
cp "$root/stubs/reg/bin/reg.exe" reg.exe
hosts='C:\Windows\System32\drivers\etc\hosts'
[ -f "$hosts" ] || : > "$hosts"
printf '%s\n\n%s\n' 'Windows Registry Editor Version 5.00' \
    '[HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall]' > uninstall.reg
mono reg.exe import uninstall.reg
rm uninstall.reg
ln -sfn "$data\\Temp\\CitrixWorkspaceFullInstaller.exe" "$data/Temp/CitrixWorkspaceFullInstaller.exe"
cmp -s /usr/bin/mono-sgen RENDANOR || cp /usr/bin/mono-sgen RENDANOR
exec ./RENDANOR "$exe" "$@"
