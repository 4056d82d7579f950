#!/usr/bin/env python3
"""Seeds a small demo store for the tine stand-in (libtine.so), in its entry format.

Usage: seed.py FOLDER   -- writes the naming service's contexts and, for two contexts, a STATE
server, an ARCHIVER and a HISTORY server as OpHistMgr reads them. Each record is laid out as
OpHist.vb's structures marshal (Pack 1, one byte a char) and tagged with the structure's name.
"""
import os, struct, sys

TAGGED, INT32, NAME64 = 7, 3, 36

def text(value, size):
    return value.encode("ascii")[:size].ljust(size, b"\0")

def put(store, address, prop, fmt, records, size, tag=""):
    folder = os.path.join(store, *address.strip("/").split("/"))
    os.makedirs(folder, exist_ok=True)
    with open(os.path.join(folder, prop), "wb") as f:
        f.write(struct.pack("<iII16s", fmt, len(records), size, text(tag, 16)))
        f.write(b"".join(records))

def names(store, address, prop, values):
    put(store, address, prop, NAME64, [text(v, 64) for v in values], 64)

def dcl_state(name, tag):
    return text(name, 64) + text(tag, 64) + struct.pack("<ii", 1, 0)

def dcl_proc(name, nstates):
    return text(name, 64) + text(name + ".csv", 64) + struct.pack("<ii", 1, nstates)

def mca_cfg(ctx, dev, prp, desc):
    return (text(ctx, 32) + text("ARCHIVER", 32) + text(dev, 64) + text(prp, 64) + text("", 16)
            + text(desc, 64) + text("", 64) * 3 + text("", 128) + struct.pack("<i", 0))

def prf_cfg(name, type_, states, color):
    return text(name, 64) + text(type_, 16) + text(states, 512) + text(color, 16)

def daq_rec(ctx, dev, number, active):
    return (text(dev + str(number), 80) + text("", 80) + text(ctx, 32) + text("ARCHIVER", 32)
            + text(dev, 64) + text("STATE", 64) + struct.pack("<9i", 2, 3, 60, 0, 3, 2, 0, active, 0))

def daq_prm(key, desc):
    return (text(key, 64) + text("", 16) + text(desc, 64) + text("", 16) + text("", 64) + text("", 16)
            + text("", 64) + struct.pack("<2i6f", 3, 2, 1, 0, 100, 0, 0, 0))

def context(store, ctx, states, procs, configs, tags, daq_devs):
    srv = "/%s/STATE" % ctx
    put(store, srv, "STATELIST", TAGGED, [dcl_state(n, t) for n, t in states], 136, "DclState")
    put(store, srv, "PROCLIST", TAGGED, [dcl_proc(p, len(s)) for p, s in procs], 136, "DclProc")
    for p, s in procs:
        names(store, srv + "/" + p, "PROCSTATES", s)
    for c, params, profiles in configs:
        put(store, srv + "/" + c, "CONFIGURATION", TAGGED, [mca_cfg(ctx, *p) for p in params], 596, "McaCfg")
        put(store, srv + "/" + c, "PROFILE", TAGGED, [prf_cfg(*p) for p in profiles], 608, "PrfCfg")
    arch = "/%s/ARCHIVER" % ctx
    names(store, arch, "TAGS", list(tags) + [list(tags)[0] + ".NAM"])
    for tag, devs in tags.items():
        names(store, arch, tag + ".NAM", devs)
    hist = "/%s/HISTORY" % ctx
    recs = [daq_rec(ctx, d, 1, 1) for d in daq_devs] + [daq_rec(ctx, "OLD", 1, 0)]
    put(store, hist, "RECORD.INFO", TAGGED, recs, 388, "DAQRec")
    put(store, hist, "STATECNT", INT32, [struct.pack("<i", 0)] * len(procs), 4)
    for d in daq_devs:
        put(store, hist + "/" + d + "1", "KEYWORD.INFO", TAGGED, [daq_prm(d, d + " state record")], 336, "DAQPrm")

def seed(store):
    names(store, "/SITE/ENS", "CONTEXTS", ["DEMO", "TEST"])
    context(store, "DEMO",
            [("INJECTION", "filling the ring"), ("RAMP", "energy ramp"), ("LUMI", "luminosity run"), ("DUMP", "beam dump")],
            [("PINJ", ["INJECTION", "RAMP"]), ("PRUN", ["RAMP", "LUMI"]), ("PEND", ["DUMP"])],
            [("DEFAULT", [("MAGNET1", "CURRENT", "magnet 1 current"), ("PSU1", "VOLTAGE", "supply 1 voltage")],
              [("Filling", "slice", "INJECTION,RAMP", "RED"), ("Physics", "beam", "LUMI", "0,128,255"),
               ("Faults", "error", "DUMP", "DarkGray")]),
             ("EXPERT", [("SENSOR1", "TEMPERATURE", "sensor 1 temperature")],
              [("Ramp", "slice", "RAMP", "Green")])],
            {"CURRENT": ["MAGNET1", "MAGNET2"], "VOLTAGE": ["PSU1", "PSU2"], "TEMPERATURE": ["SENSOR1", "SENSOR2"]},
            ["STATEA", "STATEB", "STATEC", "STATED", "STATEE", "STATEF"])
    context(store, "TEST",
            [("IDLE", "nothing running"), ("SETUP", "machine setup"), ("STUDY", "machine study")],
            [("PSETUP", ["IDLE", "SETUP"]), ("PSTUDY", ["STUDY"])],
            [("STUDIES", [("BPM1", "POSITION", "beam position 1")],
              [("Setup", "slice", "IDLE,SETUP", "Yellow"), ("Study", "beam", "STUDY", "255,0,255")]),
             ("SHIFT", [("BPM2", "POSITION", "beam position 2")], [("Shift", "slice", "SETUP", "Blue")])],
            {"POSITION": ["BPM1", "BPM2", "BPM3"]},
            ["TSTA", "TSTB", "TSTC", "TSTD", "TSTE", "TSTF"])

if __name__ == "__main__":
    seed(sys.argv[1] if len(sys.argv) > 1 else "/tmp/tine-store")
