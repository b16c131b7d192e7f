#!/usr/bin/env bash
# Installs what a fresh Debian machine lacks to build, run and test ZenveVan.
set -e
need=()
for p in mono-complete xvfb xauth fonts-dejavu-core mariadb-server socat cups cups-bsd; do
  dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -q
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${need[@]}"
fi
