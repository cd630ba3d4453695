# Sourced by build.sh and start.sh: the environment the add-in runs in under Mono.
# - backslash paths of the code work (MONO_IOMAP), the UI culture is German (the language file
#   that ships is lng.de), with a UTF-8 locale generated here when the system has none;
# - the language file goes where App_CommonPath(Languages) looks: <CommonApplicationData>/WELROTRA/
#   Outlook_cRMConnector/Resources (/usr/share under Mono), or the home folder, where the code
#   falls back to when it can't create that folder.
export MONO_IOMAP=all
if ! locale -a 2>/dev/null | grep -qi '^de_DE\.utf-\?8$'; then
  export LOCPATH=/tmp/locale
  [ -d "$LOCPATH/de_DE.UTF-8" ] || { mkdir -p "$LOCPATH" && localedef -i de_DE -f UTF-8 "$LOCPATH/de_DE.UTF-8" 2>/dev/null; }
fi
{ export LANG=de_DE.UTF-8 LC_ALL=de_DE.UTF-8; } 2>/dev/null
install_languages() {
  local dir=/usr/share/WELROTRA/Outlook_cRMConnector/Resources
  mkdir -p "$dir" 2>/dev/null && [ -w "$dir" ] || dir=$HOME
  cp 002_OutlookcRMConnector/src/bin/Debug/net48/Languages/lng.*.resources "$dir/" 2>/dev/null || true
}
