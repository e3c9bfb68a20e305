# Stand-in for the GSM modem, a device: a pseudo terminal linked as ./COM1 that answers until stopped; ERROR to the parts given as arguments.
import os, pty, sys
master, line_side = pty.openpty()
os.path.lexists('COM1') and os.remove('COM1')
os.symlink(os.ttyname(line_side), 'COM1')
sent, line = 0, b''
while True:
    for c in os.read(master, 512):
        line += bytes([c])
        if c == 26:
            sent += 1
            os.write(master, b'\r\nERROR\r\n' if str(sent) in sys.argv else b'\r\n+CMGS: %d\r\n\r\nOK\r\n' % sent)
        elif c == 13:
            os.write(master, b'> ' if line.startswith(b'AT+CMGS=') else b'\r\nOK\r\n')
        else:
            continue
        line = b''
