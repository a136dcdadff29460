#!/usr/bin/env bash
# Stand-in FTP server for the demo user's FTP settings (stubs/UTS_Core/uts_demo.sql): Debian's
# pyftpdlib on 127.0.0.1:2121, user uts, password uts, write-enabled, files under ftp-root/.
# Does nothing when the port already answers.
root="$(cd "$(dirname "$0")/.." && pwd)/ftp-root"
up() { (exec 3<>/dev/tcp/127.0.0.1/2121) 2>/dev/null; }
up && exit 0
mkdir -p "$root"
nohup /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 2121 -w -u uts -P uts -d "$root" >"$root.log" 2>&1 &
for _ in $(seq 50); do up && exit 0; sleep 0.2; done
echo "The FTP server did not start: see $root.log" >&2
exit 1
