#!/usr/bin/env bash
# Stand-in for the board's serial line: a pty pair from socat, one end linked as $BOARD_PORT (a
# /dev/ttyUSB<N> that "update List" finds), the other end read into $BOARD_LOG, which so holds every
# byte the board received. It runs the command given to it with modem-lines.so preloaded, so that
# Mono's SerialPort can open the pty, and ends the line when that command ends.
# Usage: bash stubs/serial-line.sh COMMAND [ARGUMENTS...]
set -e
here=$(cd "$(dirname "$0")" && pwd)
export BOARD_PORT=${BOARD_PORT:-/dev/ttyUSB0} BOARD_LOG=${BOARD_LOG:-/tmp/board.log}
gcc -shared -fPIC -o "$here/modem-lines.so" "$here/modem-lines.c" -ldl
socat -u pty,raw,echo=0,link="$BOARD_PORT" CREATE:"$BOARD_LOG" &
socat_pid=$!
while [ ! -e "$BOARD_PORT" ]; do sleep 0.1; done
# holding the port open keeps the line up while the program opens and closes it
exec 3<>"$BOARD_PORT"
set +e
LD_PRELOAD="$here/modem-lines.so" "$@"
status=$?
exec 3>&-
kill $socat_pid
exit $status
