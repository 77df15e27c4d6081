# Stand-in for the programs beside FenneTix that share its slot table: prints slot N, or writes VALUE into it.
import os, struct, sys, tempfile

fd = os.open(os.path.join(tempfile.gettempdir(), "Slots"), os.O_RDWR | os.O_CREAT)
if os.fstat(fd).st_size < 4000:
    os.ftruncate(fd, 4000)
n = int(sys.argv[1]) * 4
if len(sys.argv) > 2:
    os.pwrite(fd, struct.pack("<f", float(sys.argv[2])), n)
else:
    print(struct.unpack("<f", os.pread(fd, 4, n))[0])
