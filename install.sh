#!/usr/bin/env bash
# Installs what the build, the tests and the stand-ins need, on a clean machine.
set -euo pipefail
cd "$(dirname "$0")"
export DEBIAN_FRONTEND=noninteractive
apt-get update
apt-get install -y --no-install-recommends mono-complete libgdiplus xvfb xauth fonts-dejavu-core \
    libsqlite3-0 slapd ldap-utils matchbox-window-manager gcc libc6-dev libx11-dev xdotool
dotnet restore EVRENO.sln
# PowerShell for the Azure AD and Exchange Online stand-ins (stubs/azure), at the path where
# stubs/Framework/PowerShell runs it; installed once, with a second try where the registry fails to answer.
if [ ! -x /opt/pwsh-tool/pwsh ]; then
    dotnet tool update PowerShell --version 7.6.10 --tool-path /opt/pwsh-tool ||
        { sleep 10; dotnet tool update PowerShell --version 7.6.10 --tool-path /opt/pwsh-tool; }
fi
