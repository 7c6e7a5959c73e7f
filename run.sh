#!/usr/bin/env bash
# ./run.sh test     builds everything and runs the tests against the SQL Server stand-in
# ./run.sh example  starts the example program against the SQL Server stand-in
# Either starts the stand-in (stubs/SqlServer) on a fresh data folder with src/Schema.sql loaded
# and stops it again when done, also when a test fails.
set -euo pipefail
cd "$(dirname "$0")"
mode=${1:-test}
need=""
command -v mono >/dev/null || need="mono-complete"
command -v Xvfb >/dev/null || need="$need xvfb"
if [ -n "$need" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi

port=14330
scripts=(src/Schema.sql)
[ "$mode" = example ] && scripts+=(example/Ornek.sql)
dotnet build stubs/SqlServer -c Release -o build/SqlServer -v q -nologo
data=$(mktemp -d)
dotnet build/SqlServer/SqlServer.dll "$port" "$data" "${scripts[@]}" &
server=$!
xserver=""
trap 'kill $server $xserver 2>/dev/null; rm -rf "$data"' EXIT
for _ in $(seq 100); do
  (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break
  kill -0 $server 2>/dev/null || { echo "the SQL Server stand-in did not start" >&2; exit 1; }
  sleep 0.2
done

# WinForms needs an X display: Xvfb takes the first free display number itself (-displayfd),
# and writes it when it is ready; xvfb-run went on without a display when its own tries failed.
if [ "$mode" = test ] || [ -z "${DISPLAY:-}" ]; then
  Xvfb -displayfd 3 -nolisten tcp -screen 0 1280x1024x24 3>"$data/display" 2>"$data/xvfb.log" &
  xserver=$!
  for _ in $(seq 150); do
    [ -s "$data/display" ] || ! kill -0 $xserver 2>/dev/null && break
    sleep 0.2
  done
  [ -s "$data/display" ] || { cat "$data/xvfb.log" >&2; echo "Xvfb did not start" >&2; exit 1; }
  export DISPLAY=":$(cat "$data/display")"
fi
export MONO_IOMAP=all
export SQL_CONNECTION="Data Source=127.0.0.1,$port;Initial Catalog=HR;User ID=sa;Password=sa;Encrypt=False"
case "$mode" in
  test) dotnet test tests ;;
  example)
    dotnet build example -v q -nologo
    mono example/bin/Debug/net48/Ornek.exe ;;
  *) echo "usage: ./run.sh test|example" >&2; exit 2 ;;
esac
