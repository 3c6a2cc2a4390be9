#!/usr/bin/env python3
"""Stand-in for a RenmeRioStick with its WELLABEX-Lite module: no such hardware is on this machine.

It opens a pseudo-terminal and links it at /dev/ttyUSB<N>, so that both programs list it as COM<N>.
Application mode: one child, ID 1, whose DO1-DO4 are wired to its DI1-DI4 and PWM1-PWM4 to AD1-AD4
(0x400 gives 2000 mV). Its 0x81 report goes out once a second; an 0x80 command to ID 1 or 120 sets
its outputs, and an input counts as used once its output has been set.
Program mode: it answers the binary frames (change baud, read memory, flash ID, select flash, erase,
write) on a flash image that it keeps in the file --flash names (erased when new).
With --ftdi SERIAL it is a stick: it registers with the FTDI stand-in (stubs/FTD2XX_NET), which hands
it the CBUS writes that drive RESET (CBUS0) and PGM (CBUS1). RESET released while PGM is held starts
program mode, released with PGM free application mode. Without --ftdi it is a plain adapter and
keeps the mode --mode names (that is also the mode a stick starts in).

usage: renmerio_stick.py N [--ftdi SERIAL] [--serial 7 hex digits | --mac 16 hex digits]
                           [--flash FILE] [--mode app|prog] [--no-baud]
Prints "ready" once the port is linked; SIGTERM unlinks it.
"""
import argparse
import os
import pty
import select
import signal
import sys
import termios
import time
import tty

FTDI_DIR = '/tmp/renmerio-ftdi'
CBUS_RESET, CBUS_PGM = 0x1, 0x2
CBUS_BITBANG = 0x20
MAC_ADDR = 0x01001570
FLASH_SIZE = 160 * 1024
FLASH_MANUFACTURER, FLASH_TYPE = 0x05, 0x08
CHILD_ID, ALL_CHILDREN = 1, 120


class Stick:
    def __init__(self, args):
        self.args = args
        self.mac = bytes.fromhex(args.mac or '001BC501' + '2' + args.serial)
        self.flash = bytearray(b'\xff' * FLASH_SIZE)
        self.flash_file = None
        if args.flash:
            self.flash_file = os.fdopen(os.open(args.flash, os.O_RDWR | os.O_CREAT), 'r+b')
            kept = self.flash_file.read()
            if len(kept) == FLASH_SIZE:
                self.flash[:] = kept
        self.save_flash(0, FLASH_SIZE)
        self.master, self.slave = pty.openpty()
        tty.setraw(self.slave)
        self.link = '/dev/ttyUSB%d' % args.n
        if os.path.lexists(self.link):
            os.remove(self.link)
        os.symlink(os.ttyname(self.slave), self.link)
        self.files = [self.link]
        self.cbus = None
        if args.ftdi:
            os.makedirs(FTDI_DIR, exist_ok=True)
            base = os.path.join(FTDI_DIR, args.ftdi)
            open(base + '.cbus', 'w').close()
            self.cbus = open(base + '.cbus')
            with open(base + '.tmp', 'w') as f:
                f.write('RenmeRioStick (stand-in)\nCOM%d\n' % args.n)
            os.rename(base + '.tmp', base + '.dev')
            self.files += [base + '.dev', base + '.cbus']
        self.cbus_line = ''
        self.held = set()
        self.boot(args.mode)

    def boot(self, mode):
        self.mode = mode
        self.rx = bytearray()
        self.do_state = self.do_used = 0
        self.pwm = [None] * 4
        self.packet_id = 0
        self.next_report = time.time() + 0.5
        termios.tcflush(self.slave, termios.TCIOFLUSH)

    def save_flash(self, start, end):
        if self.flash_file:
            self.flash_file.seek(start)
            self.flash_file.write(self.flash[start:end])
            self.flash_file.flush()

    # ---- the stick's RESET and PGM lines, from the FTDI stand-in's CBUS writes ----
    def poll_cbus(self):
        if not self.cbus:
            return
        while True:
            part = self.cbus.readline()
            if not part:
                return
            self.cbus_line += part
            if not self.cbus_line.endswith('\n'):
                return
            mode, mask = (int(v) for v in self.cbus_line.split())
            self.cbus_line = ''
            # high nibble: pins driven as outputs, low nibble: their levels; a driven 0 holds a line
            held = {pin for pin in (CBUS_RESET, CBUS_PGM)
                    if mode == CBUS_BITBANG and mask >> 4 & pin and not mask & pin}
            if CBUS_RESET in self.held and CBUS_RESET not in held:
                self.boot('prog' if CBUS_PGM in held else 'app')
            elif CBUS_RESET in held:
                self.mode = 'reset'
            self.held = held

    def feed(self, data):
        self.rx += data
        if self.mode == 'app':
            while b'\n' in self.rx:
                line, _, self.rx = self.rx.partition(b'\n')
                self.app_command(line.strip())
        elif self.mode == 'prog':
            while self.rx and len(self.rx) > self.rx[0]:
                frame, self.rx = self.rx[:self.rx[0] + 1], self.rx[self.rx[0] + 1:]
                if len(frame) >= 3 and xor(frame[:-1]) == frame[-1]:
                    self.prog_command(frame[1], frame[2:-1])
        else:
            self.rx.clear()

    # ---- application mode ----
    def app_command(self, line):
        try:
            msg = bytes.fromhex(line[1:].decode())
        except ValueError:
            return
        if line[:1] != b':' or len(msg) < 14 or sum(msg) % 256 or msg[1:3] != b'\x80\x01':
            return
        if msg[0] not in (CHILD_ID, ALL_CHILDREN):
            return
        state, mask = msg[3] & 0xF, msg[4] & 0xF
        self.do_state = (self.do_state & ~mask) | (state & mask)
        self.do_used |= mask
        for i in range(4):
            duty = msg[5 + i * 2] << 8 | msg[6 + i * 2]
            if duty != 0xFFFF:
                self.pwm[i] = min(duty, 0x400)

    def report(self):
        ad, low = [], 0
        for i, duty in enumerate(self.pwm):
            if duty is None:
                ad.append(0xFF)
                continue
            quarter_mv = duty * 2000 // 0x400 // 4
            ad.append(quarter_mv >> 2)
            low |= (quarter_mv & 3) << (i * 2)
        stamp = int(time.time() * 64) & 0xFFFF
        msg = bytes([CHILD_ID, 0x81, self.packet_id & 0xFF, 0x01, 150]) + (0x81000000 + self.args.n).to_bytes(4, 'big') \
            + bytes([0x00, stamp >> 8, stamp & 0xFF, 0]) + (3300).to_bytes(2, 'big') \
            + bytes([0, self.do_state, self.do_used] + ad + [low])
        self.packet_id += 1
        line = ':' + msg.hex().upper() + '%02X' % (-sum(msg) & 0xFF) + '\r\n'
        termios.tcflush(self.slave, termios.TCIFLUSH)  # nobody read the last one: no port is open
        os.write(self.master, line.encode())

    # ---- program mode ----
    def prog_command(self, kind, data):
        if kind == 0x27:
            if not self.args.no_baud:
                self.reply(0x28, 0)
        elif kind == 0x1F:
            addr, length = int.from_bytes(data[0:4], 'little'), int.from_bytes(data[4:6], 'little')
            self.reply(0x20, 0, bytes(self.memory(a) for a in range(addr, addr + length)))
        elif kind == 0x25:
            self.reply(0x26, 0, bytes([FLASH_MANUFACTURER, FLASH_TYPE]))
        elif kind == 0x2C:
            self.reply(0x2D, 0 if data[:1] == bytes([FLASH_TYPE]) else 1)
        elif kind == 0x07:
            self.flash[:] = b'\xff' * FLASH_SIZE
            self.save_flash(0, FLASH_SIZE)
            self.reply(0x08, 0)
        elif kind == 0x09:
            addr, block = int.from_bytes(data[0:4], 'little'), data[4:]
            if addr + len(block) > FLASH_SIZE:
                return self.reply(0x0A, 1)
            self.flash[addr:addr + len(block)] = block
            self.save_flash(addr, addr + len(block))
            self.reply(0x0A, 0)

    def memory(self, addr):
        if MAC_ADDR <= addr < MAC_ADDR + len(self.mac):
            return self.mac[addr - MAC_ADDR]
        return self.flash[addr] if addr < FLASH_SIZE else 0xFF

    def reply(self, kind, status, data=b''):
        frame = bytes([len(data) + 3, kind, status]) + data
        os.write(self.master, frame + bytes([xor(frame)]))

    def run(self):
        print('ready', flush=True)
        while True:
            if select.select([self.master], [], [], 0.01)[0]:
                self.feed(os.read(self.master, 4096))
            self.poll_cbus()
            if self.mode == 'app' and time.time() >= self.next_report:
                self.report()
                self.next_report += 1

    def close(self, *_):
        for path in self.files:
            if os.path.lexists(path):
                os.remove(path)
        sys.exit(0)


def xor(data):
    value = 0
    for b in data:
        value ^= b
    return value


def main():
    parser = argparse.ArgumentParser(description='RenmeRioStick / WELLABEX-Lite stand-in')
    parser.add_argument('n', type=int, help='link the port at /dev/ttyUSB<n> (COM<n>)')
    parser.add_argument('--ftdi', help="FTDI serial number: a stick whose RESET/PGM the FTDI stand-in drives")
    parser.add_argument('--serial', default='0000001', help='module serial number, 7 hex digits')
    parser.add_argument('--mac', help='the whole 8-byte MAC in hex (a module that is no WELLABEX-Lite)')
    parser.add_argument('--flash', help='file that holds the flash image')
    parser.add_argument('--mode', choices=('app', 'prog'), default='app')
    parser.add_argument('--no-baud', action='store_true', help='a boot loader that does not answer the baud change')
    stick = Stick(parser.parse_args())
    signal.signal(signal.SIGTERM, stick.close)
    signal.signal(signal.SIGINT, stick.close)
    stick.run()


if __name__ == '__main__':
    main()
