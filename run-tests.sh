#!/bin/sh
# Installs what is missing (Debian), starts PostgreSQL, loads the schema, builds and runs the tests.
set -e
cd "$(dirname "$0")"
PKGS="mono-complete xvfb xauth fonts-noto-cjk postgresql openbox"
dpkg -s $PKGS >/dev/null 2>&1 || { apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q $PKGS >/dev/null; }
# A lock file left by a server that is no longer running would stop the start.
pg_isready -q || { rm -f /var/run/postgresql/.s.PGSQL.*.lock; service postgresql start; }
db/setup.sh
dotnet build tests -nologo -v q
cd tests/bin/Debug/net48
# Under a window manager, as a user's screen is.
LANG=ja_JP.UTF-8 MONO_IOMAP=all xvfb-run -a sh -c "openbox >/dev/null 2>&1 & mono nunit3-console.exe MT1055.Tests.dll --inprocess --noresult"
