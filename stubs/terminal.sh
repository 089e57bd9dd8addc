#!/bin/sh
# Stand-in for the serial peer of 002_WindowsApplication1: a virtual serial port linked at
# $TERMINAL_PORT (default /dev/ttyUSB1, a name that SerialPort.GetPortNames lists). What is typed
# on standard input goes to the program, a line at a time; what the program sends is printed.
exec socat - "PTY,link=${TERMINAL_PORT:-/dev/ttyUSB1},raw,echo=0"
