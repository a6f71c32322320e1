#!/bin/bash
# Lays out an install folder of GiljabiStart as the product's installer would (bash install.sh
# FOLDER): the build output, the data in stubs/install (device list, the model's driver and
# software lists, the page the update check loads), placeholder art, the program stand-ins, and
# the settings and registry values the program reads. Settings of this machine:
#   GILJABI_PORT (8199)  the update server's port on 127.0.0.1
#   GILJABI_USER         the logged-on user (default: the current one)
#   GILJABI_OPT (1)      the user's update option, written when user_setting.ini is new
#   windir               the Windows folder holding peltara.ini (default FOLDER/windows)
set -e
top="$(cd "$(dirname "$0")/.." && pwd)"
inst="$(mkdir -p "$1" && cd "$1" && pwd)"
port="${GILJABI_PORT:-8199}"
user="${GILJABI_USER:-$(id -un)}"
windir="${windir:-$inst/windows}"
bin="$top/001_GiljabiStart/src/bin/Debug/net48"

tmp="$(mktemp -d)"
trap 'rm -rf "$tmp"' EXIT

# A running copy has the assemblies and libraries mapped: a file already the same is left, a
# changed one goes in as a new file (put SRC DEST; put_all SRC_FOLDER DEST_FOLDER).
put() {
    cmp -s "$1" "$2" || { cp "$1" "$2.new" && mv -f "$2.new" "$2"; }
}
put_all() {
    (cd "$1" && find . -type f) | while read -r f; do mkdir -p "$2/${f%/*}" && put "$1/$f" "$2/$f"; done
}

mkdir -p "$inst/update" "$inst/v_user" "$inst/user/$user" "$windir"
[ "$bin" -ef "$inst" ] || put_all "$bin" "$inst"
put_all "$top/stubs/install" "$inst"
put_all "$inst/html/pool/eng" "$inst/html/pool/kor"
gcc -O2 -o "$tmp/giljabi.exe" "$top/stubs/programs/standin.c"
gcc -O2 -o "$tmp/autoupdate.exe" "$top/stubs/programs/standin.c"
gcc -O2 -o "$tmp/kill_exe.exe" "$top/stubs/programs/kill_exe.c"
# The program runs through a hard link of mono named after it (a copy where no link can be made):
# Mono names other Mono processes by their executable file, so its check for a running copy finds
# the first copy only that way.
mono="$(readlink -f "$(command -v mono)")"
[ "$inst/GiljabiStart" -ef "$mono" ] || ln -f "$mono" "$inst/GiljabiStart" 2>/dev/null || put "$mono" "$inst/GiljabiStart"

# blank placeholder art the forms load (html\img\kor|eng\), at the sizes they cut their shapes
# from. (Mono's Image.FromFile hands the program's backslash paths to GDI+ unmapped, so under
# Mono the forms show without it; the forms' own error handling goes on.)
python3 - "$tmp/html/img" <<'PY'
import os, struct, sys
def bmp(path, w, h):
    data = b"\xff" * (((w * 3 + 3) // 4 * 4) * h)
    head = b"BM" + struct.pack("<IHHI", 54 + len(data), 0, 0, 54)
    head += struct.pack("<IiiHHIIiiII", 40, w, h, 1, 24, 0, len(data), 2835, 2835, 0, 0)
    open(path, "wb").write(head + data)
for lang in ("kor", "eng"):
    os.makedirs(os.path.join(sys.argv[1], lang), exist_ok=True)
    for name, w, h in [("tp_main_1.bmp", 323, 132), ("tp_back_1.bmp", 335, 146), ("pd_main.bmp", 472, 322),
                       ("b_close.jpg", 77, 28), ("b_close_o.jpg", 77, 28), ("ic1_1.bmp", 32, 38),
                       ("ic1_2.bmp", 32, 38), ("ic1_3.bmp", 32, 38), ("ic1_4.bmp", 32, 38)]:
        bmp(os.path.join(sys.argv[1], lang, name), w, h)
PY

# the installed module version and date, as the live-version check compares them with the server
[ -f "$windir/peltara.ini" ] ||
    printf '[userinfo]\nsitename=http://127.0.0.1:%s\nfilever=1.0.0\nfiledate=20100101\n' "$port" > "$windir/peltara.ini"
# server.dat: the server's address, encoded by the program's own encoder
csharp -e "print(System.Reflection.Assembly.LoadFrom(\"$inst/GiljabiStart.exe\").GetType(\"GiljabiStart._modSecurity\").GetMethod(\"g_WS_Encrypt\").Invoke(null, new object[] {\"http://127.0.0.1:$port\"}));" \
    > "$tmp/server.dat"
put_all "$tmp" "$inst"
[ -f "$inst/user/$user/user_setting.ini" ] ||
    printf '[userinfo]\nopt=%s\n' "${GILJABI_OPT:-1}" > "$inst/user/$user/user_setting.ini"

# registry values the program reads, in Mono's registry store (one value per key here)
reg_set() {
    local dir="/etc/mono/registry/LocalMachine/$(echo "$1" | tr 'A-Z\\' 'a-z/')"
    mkdir -p "$dir"
    printf '<values>\n<value name="%s"\ntype="string">%s</value>\n</values>\n' "$2" "$3" > "$dir/values.xml"
}
reg_set 'SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI\SessionData\0' LoggedOnUsername ".\\$user"
reg_set 'SOFTWARE\Sample\App' Version 1.0.0
reg_set 'SOFTWARE\Sample\Viewer' Version 3.1.0

