# STAND-IN for the registry value that the device software's setup writes: HKLM
# "Software\Jäger Meßtechnik GmbH\ADwin\Directory" value BTL = the install root, here the
# stand-in stubs/InstallRoot. Mono keeps HKLM in files under $MONO_REGISTRY_PATH (set here to
# /tmp/ADwinRegistry unless it is set already); Mono needs an absolute path in the value.
# Use in bash, from any folder:  . stubs/registry/setup.sh
export MONO_REGISTRY_PATH="${MONO_REGISTRY_PATH:-/tmp/ADwinRegistry}"
d="$MONO_REGISTRY_PATH/LocalMachine/software/jäger meßtechnik gmbh/adwin/directory"
mkdir -p "$d"
printf '<values>\n<value name="BTL"\ntype="string">%s</value>\n</values>\n' \
  "$(cd "$(dirname "${BASH_SOURCE[0]}")/../InstallRoot" && pwd)" > "$d/values.xml"
