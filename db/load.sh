#!/bin/bash
# Builds the program's databases on the local MariaDB (127.0.0.1), anew each time:
# the central database "sociedades", one company database, the master schema "ralralio", and the
# accounts the code connects with.
# usage: db/load.sh            (runs as the MariaDB root user through the local socket)
set -e
cd "$(dirname "$0")"
M="${MYSQL:-mysql -uroot}"
EMP=ralralio_demo
$M -e "DROP DATABASE IF EXISTS sociedades; DROP DATABASE IF EXISTS $EMP; DROP DATABASE IF EXISTS ralralio;
       CREATE DATABASE sociedades CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
       CREATE DATABASE $EMP CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
       CREATE DATABASE ralralio CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;"
load() { db=$1; shift; for f in "$@"; do [ -f "$f" ] || continue; $M "$db" < "$f" || { echo "db/load.sh: $f failed" >&2; exit 1; }; done; }
load sociedades sociedades/*.sql
load $EMP empresa/*.sql empresa/views/*.sql empresa/routines/*.sql
# the master schema (no rows) that schema levelling copies missing tables from and locks on
load ralralio empresa/*.sql empresa/views/*.sql empresa/routines/*.sql
load sociedades sociedades/seed/*.sql
load $EMP empresa/seed/*.sql
[ -f accounts.sql ] && $M < accounts.sql
echo "db/load.sh: sociedades and $EMP loaded"
