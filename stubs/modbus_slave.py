# Stand-in for the Modbus slave device that GuiExample talks to: one slave on pymodbus, serving
# Modbus RTU on one end of a socat pseudo-terminal pair and Modbus TCP on 127.0.0.1.
# Usage: /usr/bin/python3 stubs/modbus_slave.py [command ...]
# With a command, runs it while the slave is up and exits with its exit code; without, serves until
# stopped. Type the printed serial path into the window's port name field.
import asyncio
import os
import subprocess
import sys
import threading
import time

from pymodbus.datastore import ModbusSequentialDataBlock, ModbusServerContext, ModbusSlaveContext
from pymodbus.server import StartAsyncSerialServer, StartAsyncTcpServer
from pymodbus.transaction import ModbusRtuFramer

SERIAL_PATH = "/tmp/guiexample-tty"        # the master's end, typed into the window
SLAVE_END = "/tmp/guiexample-tty-slave"
TCP_PORT = 5020
SLAVE_ID = 1
SIZE = 100


def context():
    slave = ModbusSlaveContext(
        co=ModbusSequentialDataBlock(0, [0] * SIZE),
        di=ModbusSequentialDataBlock(0, [0] * SIZE),
        hr=ModbusSequentialDataBlock(0, [1000 + i for i in range(SIZE)]),
        ir=ModbusSequentialDataBlock(0, [2000 + i for i in range(SIZE)]),
        zero_mode=True,
    )
    return ModbusServerContext(slaves={SLAVE_ID: slave}, single=False)


async def serve(ctx):
    await asyncio.gather(
        StartAsyncSerialServer(context=ctx, framer=ModbusRtuFramer, port=SLAVE_END, baudrate=9600),
        StartAsyncTcpServer(context=ctx, address=("127.0.0.1", TCP_PORT),
                            ignore_missing_slaves=True),
    )


def main():
    socat = subprocess.Popen(["socat", f"pty,raw,echo=0,link={SERIAL_PATH}",
                              f"pty,raw,echo=0,link={SLAVE_END}"])
    while not (os.path.exists(SERIAL_PATH) and os.path.exists(SLAVE_END)):
        if socat.poll() is not None:
            return socat.returncode
        time.sleep(0.1)
    threading.Thread(target=asyncio.run, args=(serve(context()),), daemon=True).start()
    time.sleep(1)
    print(f"Modbus slave {SLAVE_ID}: serial {SERIAL_PATH}, TCP 127.0.0.1:{TCP_PORT}", flush=True)
    try:
        if len(sys.argv) > 1:
            return subprocess.call(sys.argv[1:])
        threading.Event().wait()
    except KeyboardInterrupt:
        return 0
    finally:
        socat.terminate()


if __name__ == "__main__":
    sys.exit(main())
