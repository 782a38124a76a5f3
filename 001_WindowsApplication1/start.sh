#!/usr/bin/env bash
# Starts Melnezo SPD with MariaDB, its schema and the sample rows, in the folder /tmp/melnezo,
# where the key file "C:\Program Files\MelnezoSM\Sec\Melnezo.chr" is a link to "c:\…" once that exists.
set -e
here=$(cd "$(dirname "$0")" && pwd)
bash "$here/../.ci/setup"
dotnet build -nologo -v q "$here/src/WindowsApplication1.vbproj"
mariadb < "$here/src/szerverek.sql"
mariadb < "$here/sample_rows.sql"
mkdir -p /tmp/melnezo && cd /tmp/melnezo
rm -f 'C:\Program Files\MelnezoSM\Sec\Melnezo.chr'
[ ! -e 'c:\Program Files\MelnezoSM\Sec\Melnezo.chr' ] || ln -s 'c:\Program Files\MelnezoSM\Sec\Melnezo.chr' 'C:\Program Files\MelnezoSM\Sec\Melnezo.chr'
x=; [ -n "$DISPLAY" ] || x="xvfb-run -a"
$x mono "$here/src/bin/Debug/net48/WindowsApplication1.exe"
