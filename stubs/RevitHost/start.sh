#!/bin/sh
# Starts the host example (the stand-in for Revit 2018) on the built parts. As the install manager's installer
# would, it first puts the install manager and its manifest into its per-computer bundle (under Mono, the common
# application data folder is /usr/share, so this needs root); the bundle is taken away again when the host ends,
# so that the tests find no install manager there. Arguments: commands to run, each an assembly path and a class name.
set -e
root=$(cd "$(dirname "$0")/../.." && pwd)
bundle=/usr/share/Autodesk/ApplicationPlugins/ZenvaRexToolsInstallManager2018.bundle
mkdir -p "$bundle"
cp "$root/build/RFInstallManager.dll" "$root/build/ZenvaRexToolsInstallManager2018.addin" "$bundle/"
trap 'rm -rf "$bundle"' EXIT
MONO_IOMAP=all mono "$root/build/RevitHost.exe" "$@"
