#!/usr/bin/env bash
# Installs what the build, the tests and the stand-ins need, on a clean machine.
set -euo pipefail
cd "$(dirname "$0")"
export DEBIAN_FRONTEND=noninteractive
apt-get update
apt-get install -y --no-install-recommends mono-complete libgdiplus xvfb xauth fonts-dejavu-core \
    libsqlite3-0 slapd ldap-utils matchbox-window-manager gcc libc6-dev
dotnet restore EVRENO.sln
