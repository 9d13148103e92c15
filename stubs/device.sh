#!/bin/bash
# Stand-in for the serial sensor, run at the far end of a pseudo-terminal made by socat:
#   socat pty,link=/tmp/BelveTia-COM1,raw,echo=0 "EXEC:stubs/device.sh 1 2"
# Reads requests ending in CR; answers "?N" for an index N among its arguments with a measurement
# value, any other request with ERR.1, each followed by CR LF.
while IFS= read -r -d $'\r' Request; do
    if [[ $Request == \?* && " $* " == *" ${Request#\?} "* ]]; then
        printf '%d.%d\r\n' $((RANDOM % 100)) $((RANDOM % 10))
    else
        printf 'ERR.1\r\n'
    fi
done
