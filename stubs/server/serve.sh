#!/bin/bash
# Stand-in for the update server: lays out its folder (stubs/server/www) as the client asks for
# it and serves it with nginx on 127.0.0.1:$GILJABI_PORT (default 8199). GILJABI_FILEVER and
# GILJABI_FILEDATE (1.0.0, 20100101) are the module version and file date it announces to the
# live-version check.
set -e
here="$(cd "$(dirname "$0")" && pwd)"
port="${GILJABI_PORT:-8199}"
www="$here/www"
run="${TMPDIR:-/tmp}/giljabi-server-$port"
model=AB100

rm -rf "$www"
mkdir -p "$www/drvdata" "$run"
echo ok > "$www/drvdata/check.dat"
for lang in 0009 0012; do
    mkdir -p "$www/drvdata/xml/$lang" "$www/auto_four/$model/$lang"
    cp "$here/$model.xml" "$www/drvdata/xml/$lang/$model.xml"
    (cd "$www/drvdata/xml/$lang" && gcab -c "$model.cab" "$model.xml" && rm "$model.xml")
    # live-version check: module version and dates of the module files
    echo "${GILJABI_FILEVER:-1.0.0}" > "$www/auto_four/$model/$lang/filever.dat"
    printf '[files]\nGiljabiStart.exe=1\nautoupdate.exe=1\n' > "$www/auto_four/$model/$lang/update.dat"
    printf '[dateinfo]\nGiljabiStart.exe=%s\nautoupdate.exe=20100101\n' "${GILJABI_FILEDATE:-20100101}" \
        > "$www/auto_four/$model/$lang/filedate.ini"
done
# the catalogue's downloadable files, of the sizes it gives
grep -o 'up_filename="[^"]*" up_filesize="[0-9]*" up_filepath="[^"]*"' "$here/$model.xml" |
while IFS='"' read -r _ name _ size _ path _; do
    mkdir -p "$www/drvdata/$path"
    yes "$name" | head -c "$size" > "$www/drvdata/$path/$name"
done

if [ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null; then
    sleep 1
fi
sed -e "s|__RUN__|$run|g" -e "s|__ROOT__|$www|g" -e "s|__PORT__|$port|g" "$here/nginx.conf" > "$run/nginx.conf"
nginx -p "$run" -e "$run/error.log" -c "$run/nginx.conf"
