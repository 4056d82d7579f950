#!/usr/bin/env python3
"""Stand-in for a front-end controller's (FEC's) command pipe, for AttachFec.

Usage: fec.py FECNAME   -- listens on the Unix-domain socket FECNAME.ipc in $PIPE_DIR (default
/tmp), in message mode, which the kernel32 stand-in opens for \\\\.\\pipe\\FECNAME.ipc, and
answers each command (one message) from its own state. While the debug level is above 0 it
writes a debug line every second.
"""
import os, selectors, socket, sys, time

VERSION = "fec stand-in 1.0"
name = sys.argv[1] if len(sys.argv) > 1 else "SINEFEC.1"
path = os.path.join(os.environ.get("PIPE_DIR", "/tmp"), name + ".ipc")
started = time.time()
debug = 0
stats = {"commands": 0, "bytes in": 0, "bytes out": 0, "debug lines": 0}
clients = {}  # socket -> (client number, connect time)
client_count = 0

def answer(cmd):
    global debug
    words = cmd.split()
    if cmd.startswith("set debug="):
        try:
            debug = int(cmd.split("=", 1)[1])
        except ValueError:
            return "bad debug level: " + cmd.split("=", 1)[1]
        return "debug level set to %d" % debug
    if cmd == "help":
        return "commands: help, set debug=N, get clients, get contracts, get connections, " \
               "get stats, get modules, get time, get version, get settings"
    if len(words) != 2 or words[0] != "get":
        return "unknown command: " + cmd
    what = words[1]
    if what == "clients":
        return "\r\n".join("client %d connected %s" % (n, time.strftime("%H:%M:%S", time.localtime(t)))
                           for n, t in clients.values()) or "no clients"
    if what == "contracts":
        return "contracts: %d (one command contract per attached client)" % len(clients)
    if what == "connections":
        return "connections: %d on %s" % (len(clients), path)
    if what == "stats":
        return "\r\n".join("%s: %d" % kv for kv in stats.items()) + \
               "\r\nup: %d s" % (time.time() - started)
    if what == "modules":
        return "modules: %s (pid %d)" % (name, os.getpid())
    if what == "time":
        return time.strftime("%Y-%m-%d %H:%M:%S")
    if what == "version":
        return VERSION
    if what == "settings":
        return "name=%s\r\npipe=%s\r\ndebug=%d" % (name, path, debug)
    return "unknown command: " + cmd

def send(conn, text):
    data = (text + "\r\n").encode()
    try:
        conn.sendall(data)
        stats["bytes out"] += len(data)
    except OSError:
        drop(conn)

def drop(conn):
    if conn in clients:
        sel.unregister(conn)
        del clients[conn]
        conn.close()

if os.path.exists(path):
    os.unlink(path)
server = socket.socket(socket.AF_UNIX, socket.SOCK_SEQPACKET)
server.bind(path)
server.listen()
sel = selectors.DefaultSelector()
sel.register(server, selectors.EVENT_READ)
print("FEC %s listening on %s" % (name, path), flush=True)
next_debug = time.time() + 1
while True:
    for key, _ in sel.select(timeout=max(0, next_debug - time.time())):
        if key.fileobj is server:
            conn, _ = server.accept()
            client_count += 1
            clients[conn] = (client_count, time.time())
            sel.register(conn, selectors.EVENT_READ)
            continue
        conn = key.fileobj
        data = conn.recv(4096)
        if not data:
            drop(conn)
            continue
        stats["commands"] += 1
        stats["bytes in"] += len(data)
        send(conn, answer(data.decode(errors="replace").strip()))
    if time.time() >= next_debug:
        next_debug = time.time() + 1
        if debug > 0:
            stats["debug lines"] += 1
            for conn in list(clients):
                send(conn, "[debug %d] %s commands=%d" % (debug, time.strftime("%H:%M:%S"), stats["commands"]))
