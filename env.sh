# Sourced by build.sh and start.sh: the environment the add-in runs in under Mono.
# - backslash paths of the code work (MONO_IOMAP), the UI culture is German (the language file
#   that ships is lng.de), with a UTF-8 locale generated here when the system has none;
# - the language file goes where App_CommonPath(Languages) looks: <CommonApplicationData>/WELROTRA/
#   Outlook_cRMConnector/Resources (/usr/share under Mono), the style files to .../Styles, or both
#   to the home folder, where the code falls back to when it can't create that folder.
export MONO_IOMAP=all
if ! locale -a 2>/dev/null | grep -qi '^de_DE\.utf-\?8$'; then
  export LOCPATH=/tmp/locale
  [ -d "$LOCPATH/de_DE.UTF-8" ] || { mkdir -p "$LOCPATH" && localedef -i de_DE -f UTF-8 "$LOCPATH/de_DE.UTF-8" 2>/dev/null; }
fi
{ export LANG=de_DE.UTF-8 LC_ALL=de_DE.UTF-8; } 2>/dev/null
install_languages() {   # and the style files beside them (App_CommonPath(Styles)); each file is replaced by a
  # rename, not rewritten, so an add-in already running reads on in the file it opened
  local dir=/usr/share/WELROTRA/Outlook_cRMConnector styles f to
  mkdir -p "$dir/Resources" "$dir/Styles" 2>/dev/null && [ -w "$dir/Resources" ] && styles=$dir/Styles dir=$dir/Resources || dir=$HOME styles=$HOME
  for f in 002_OutlookcRMConnector/src/bin/Debug/net48/Languages/lng.*.resources 002_OutlookcRMConnector/Styles/*.isl; do
    to=$dir; [ "${f##*.}" = isl ] && to=$styles
    [ -f "$f" ] && cp "$f" "$to/.$$.new" && mv -f "$to/.$$.new" "$to/${f##*/}"
  done
  true
}
