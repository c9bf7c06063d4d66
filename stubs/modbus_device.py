#!/usr/bin/python3
"""Stand-in for the Modbus field device: a Modbus slave built on pymodbus.

It serves Modbus TCP on 127.0.0.1 (port 502 unless a second argument names another) and Modbus RTU
on the serial device named by the first argument, both over one data store of addresses 0 to 9999
in each table. Coils and holding registers start at zero and keep what is written. Input registers
and discrete inputs are read-only on the wire and hold a pattern: each input register holds its
own address, and each discrete input at an odd address is on.

Usage: modbus_device.py SERIAL_DEVICE [TCP_PORT]
"""
import asyncio
import logging
import sys

from pymodbus.datastore import ModbusSequentialDataBlock, ModbusServerContext, ModbusSlaveContext
from pymodbus.server import StartAsyncSerialServer, StartAsyncTcpServer
from pymodbus.transaction import ModbusRtuFramer

SIZE = 10000


async def main(serial_device, tcp_port):
    store = ModbusSlaveContext(
        co=ModbusSequentialDataBlock(0, [0] * SIZE),
        hr=ModbusSequentialDataBlock(0, [0] * SIZE),
        ir=ModbusSequentialDataBlock(0, list(range(SIZE))),
        di=ModbusSequentialDataBlock(0, [address % 2 for address in range(SIZE)]),
        zero_mode=True,
    )
    # single: one device that answers every unit id
    context = ModbusServerContext(slaves=store, single=True)
    tcp = await StartAsyncTcpServer(context, address=("127.0.0.1", tcp_port), defer_start=True)
    rtu = await StartAsyncSerialServer(context, framer=ModbusRtuFramer, port=serial_device,
                                       baudrate=9600, defer_start=True)
    await rtu.start()
    await asyncio.gather(tcp.serve_forever(), rtu.serve_forever())


if __name__ == "__main__":
    # pymodbus logs every closed client connection as an error
    logging.getLogger("pymodbus").setLevel(logging.CRITICAL)
    asyncio.run(main(sys.argv[1], int(sys.argv[2]) if len(sys.argv) > 2 else 502))
