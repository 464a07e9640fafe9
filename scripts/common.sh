# Shared by test.sh and start.sh: installs what is missing, builds, and starts the MariaDB server
# that stands in for the accounting program's SQL Server (data in .work/, port 33306).
set -euo pipefail
ROOT="$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)"
WORK="$ROOT/.work"
export LANG=pl_PL.UTF-8 MONO_IOMAP=all DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
export JK_POLACZENIE_SQL="Server=127.0.0.1;Port=33306;User ID=jk;Database=CDN"

install_missing() {
  local missing=()
  command -v mono >/dev/null || missing+=(mono-complete)
  command -v xvfb-run >/dev/null || missing+=(xvfb xauth)
  command -v mariadbd >/dev/null || missing+=(mariadb-server)
  if [ ${#missing[@]} -gt 0 ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y "${missing[@]}"
  fi
  command -v dotnet >/dev/null || { echo "the .NET SDK (dotnet) is needed to build" >&2; exit 1; }
}

build() {
  dotnet build "$ROOT/tests/JKRALMEBEX2OPTOffline.Tests" -c Release -nologo -v q -clp:ErrorsOnly
}

start_database() {
  mkdir -p "$WORK"
  if [ ! -d "$WORK/mariadb/mysql" ]; then
    mariadb-install-db --user=root --datadir="$WORK/mariadb" --auth-root-authentication-method=socket >/dev/null 2>&1
  fi
  if ! mariadb-admin --socket="$WORK/mariadb.sock" ping >/dev/null 2>&1; then
    mariadbd --user=root --datadir="$WORK/mariadb" --socket="$WORK/mariadb.sock" \
      --bind-address=127.0.0.1 --port=33306 --pid-file="$WORK/mariadb.pid" >"$WORK/mariadb.log" 2>&1 &
    for _ in $(seq 60); do
      mariadb-admin --socket="$WORK/mariadb.sock" ping >/dev/null 2>&1 && break
      sleep 1
    done
  fi
  mariadb --socket="$WORK/mariadb.sock" -u root < "$ROOT/stubs/cdn_bazy.sql"
}

stop_database() {
  [ -f "$WORK/mariadb.pid" ] && kill "$(cat "$WORK/mariadb.pid")" 2>/dev/null || true
}
