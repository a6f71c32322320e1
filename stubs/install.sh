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

mkdir -p "$inst/update" "$inst/v_user" "$inst/user/$user" "$windir"
[ "$bin" -ef "$inst" ] || cp -r "$bin"/. "$inst"/
cp -r "$top/stubs/install"/. "$inst"/
mkdir -p "$inst/html/pool/kor" && cp "$inst/html/pool/eng"/* "$inst/html/pool/kor"/
gcc -O2 -o "$inst/giljabi.exe" "$top/stubs/programs/standin.c"
gcc -O2 -o "$inst/autoupdate.exe" "$top/stubs/programs/standin.c"
gcc -O2 -o "$inst/kill_exe.exe" "$top/stubs/programs/kill_exe.c"

# blank placeholder art the forms load (html\img\kor|eng\), at the sizes they cut their shapes
# from. (Mono's Image.FromFile hands the program's backslash paths to GDI+ unmapped, so under
# Mono the forms show without it; the forms' own error handling goes on.)
python3 - "$inst/html/img" <<'PY'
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
    > "$inst/server.dat"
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

