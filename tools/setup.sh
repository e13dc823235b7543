#!/usr/bin/env bash
# Installs what a clean machine lacks (Debian packages; NuGet comes on restore) and builds the solution.
# Sourced by test.sh and start.sh; sets the environment every run here needs.
CALLER_PWD=$PWD
cd "$(dirname "${BASH_SOURCE[0]}")/.."
ROOT=$PWD
PACKAGES="locales mono-complete xvfb xauth libgdiplus postgresql msitools wixl gss-ntlmssp cups printer-driver-cups-pdf socat openbox trayer"
SUDO=""; [ "$(id -u)" != 0 ] && SUDO=sudo
missing=""
for p in $PACKAGES; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
if [ -n "$missing" ]; then
  $SUDO apt-get update -q >/dev/null && DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y -q $missing >/dev/null || { echo "could not install:$missing"; exit 1; }
fi
# The German UTF-8 locale that the runs use (Mono's console and GTK read it from the C library).
locale -a 2>/dev/null | grep -qi '^de_DE.utf8$' || $SUDO localedef -i de_DE -f UTF-8 de_DE.UTF-8
# CUPS with a PDF printer (cups-pdf, pages into ~/PDF) as the default printer, for the table plan's print.
pgrep -x cupsd >/dev/null || $SUDO /usr/sbin/cupsd
lpstat -d 2>/dev/null | grep -q ': PDF$' || { $SUDO lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd && $SUDO lpadmin -d PDF; } 2>/dev/null
if [ -z "$KASSE_NOBUILD" ]; then
  dotnet build "$ROOT/Kasse.slnx" -nologo -v q -clp:ErrorsOnly || { echo "build failed"; exit 1; }
fi
export LANG=de_DE.UTF-8 MONO_IOMAP=all
export PGHOST=127.0.0.1 PGPORT=${PGPORT:-5433} PGUSER=postgres
export NTLM_USER_FILE=${NTLM_USER_FILE:-$ROOT/stubs/SqlServer/ntlm_user}
NUGET=${NUGET_PACKAGES:-$HOME/.nuget/packages}
XUNIT="$NUGET/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
# start_x [wm]: a private Xvfb on a free display for this run (DISPLAY set, stopped on exit; -noreset: the server
# would reset when its last client leaves and drop the connections that come meanwhile); with "wm" also a
# window manager (openbox), which activates windows and takes keys to them as on a desktop, and a system tray (trayer)
# for the programs' tray icons.
start_x() {
  local f; f=$(mktemp)
  Xvfb -displayfd 3 -noreset -screen 0 1280x1024x24 -nolisten tcp 3>"$f" >/dev/null 2>&1 &
  XVFB_PID=$!
  for i in $(seq 100); do [ -s "$f" ] && break; sleep 0.1; done
  export DISPLAY=:$(cat "$f"); rm -f "$f"
  [ "$1" = wm ] && { openbox >/dev/null 2>&1 & trayer >/dev/null 2>&1 & }
}
