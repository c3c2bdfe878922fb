# The installed environment that the program reads on a Windows machine where the product is
# installed, made of stand-ins. Source it: `. stubs/env.sh [DIR]` creates DIR (default:
# $COMPASS_ENV if set, else .env in the checkout, which git ignores) when it is absent, builds the
# native stand-ins of kernel32 and shlwapi when needed, and exports the variables the program runs
# with under Mono.
# DIR holds: the Mono registry (the product's keys, the SQL Server instance COMPASS20 in the layout
# of stubs/ADODB/SqlServer.vb, the DSN details of the active database); the install path with its
# Database folder, the stored connection string and an upgrade script; the Windows folder with
# Frontshell.ini; the instance's databases (SQLite files: master, CompassDB, OtherDB, which lacks
# tables); the logins sa, compassuser (no server rights; reads and writes CompassDB) and
# reportuser (only reads CompassDB); and the Fixed2k ODBC DSN (SQLite through unixODBC).
stubs=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
env_dir=$(realpath -m "${1:-${COMPASS_ENV:-$stubs/../.env}}")

if [ ! -d "$env_dir" ]; then
    host=$(hostname)
    data="$env_dir/MSSQL/Data"
    mkdir -p "$data" "$env_dir/Log" "$env_dir/Windows" "$env_dir/Compass/Database" "$env_dir/Compass/Cache" "$env_dir/Compass/EXE"

    # reg 'KEY' name=value ...: a key of HKLM with string values; name[]=a,b is a list of strings.
    reg() {
        local dir="$env_dir/registry/LocalMachine/$(printf '%s' "$1" | tr '\\A-Z' '/a-z')" pair name value item
        shift
        mkdir -p "$dir"
        {
            echo "<values>"
            for pair in "$@"; do
                name=${pair%%=*} value=${pair#*=}
                if [[ $name == *'[]' ]]; then
                    echo "<value name=\"${name%[]}\" type=\"string-array\">"
                    for item in ${value//,/ }; do echo "<string>$item</string>"; done
                    echo "</value>"
                else
                    echo "<value name=\"$name\" type=\"string\">$value</value>"
                fi
            done
            echo "</values>"
        } > "$dir/values.xml"
    }
    reg 'SOFTWARE\Honeywell\COMPASS\Log' "LogPath=$env_dir/Log"
    reg 'SOFTWARE\Honeywell\Installation_Compass' "InstallationType=Server"
    reg 'SOFTWARE\NORVIBEX\Compass' "InstallPath=$env_dir/Compass"
    reg 'SOFTWARE\Microsoft\Microsoft SQL Server' "InstalledInstances[]=COMPASS20"
    reg 'SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL' "COMPASS20=MSSQL10.COMPASS20"
    reg 'SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10.COMPASS20\Setup' "SQLDataRoot=$data" "Edition=Express Edition" "TcpPort=1433"
    reg 'SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10.COMPASS20\Tools\ClientSetup' "Path=$stubs/sqlcmd/bin/Debug/net48"
    reg 'Software\ODBC\ODBC.INI\SQLCompass' "Server=$host\\COMPASS20" "Database=CompassDB" "LastUser=sa" "Trusted_Connection=No"

    sqlite3 "$data/master.mdf" <<SQL
CREATE TABLE sysdatabases (name TEXT, filename TEXT);
CREATE TABLE syslogins (name TEXT, password TEXT, sysadmin INTEGER);
INSERT INTO sysdatabases VALUES ('master', '$data/master.mdf'), ('CompassDB', '$data/CompassDB.mdf'), ('OtherDB', '$data/OtherDB.mdf');
INSERT INTO syslogins VALUES ('sa', '<DEFAULT_SA_PASSWORD>', 1), ('compassuser', 'compass123', 0), ('reportuser', 'report123', 0);
SQL
    sqlite3 "$data/CompassDB.mdf" <<'SQL'
CREATE TABLE sysusers (name TEXT, role TEXT);
INSERT INTO sysusers VALUES ('compassuser', 'db_datareader'), ('compassuser', 'db_datawriter'), ('reportuser', 'db_datareader');
CREATE TABLE Users (user_id INTEGER PRIMARY KEY, name TEXT, password TEXT);
INSERT INTO Users VALUES (1, 'admin', 'admin123'), (2, 'operator', 'operator123');
CREATE TABLE user_security_options (user_id INTEGER, Global_Option_id INTEGER, value TEXT);
INSERT INTO user_security_options VALUES (1, 1, '-1');
CREATE TABLE Companies (company_id INTEGER, company_active TEXT);
INSERT INTO Companies VALUES (105, '1');
CREATE TABLE DealerFeatures (CompassXML TEXT);
SQL
    sqlite3 "$data/OtherDB.mdf" <<'SQL'
CREATE TABLE Users (user_id INTEGER PRIMARY KEY, name TEXT, password TEXT);
SQL
    sqlite3 "$env_dir/Fixed2k.db" <<'SQL'
CREATE TABLE DealerFeatures (CompassXML TEXT);
INSERT INTO DealerFeatures VALUES ('<Compass><Dealers><Dealer Name="Evdario" EnableDealer="False"/></Dealers></Compass>');
CREATE TABLE Companies (company_id INTEGER, company_active TEXT);
INSERT INTO Companies VALUES (105, '0');
SQL
    printf '[Fixed2k]\nDriver=SQLite3\nDatabase=%s\n' "$env_dir/Fixed2k.db" > "$env_dir/odbc.ini"

    printf 'DSN=SQLCompass;UID=sa;PWD=<DEFAULT_SA_PASSWORD>;DATABASE=CompassDB;SERVER=%s\\COMPASS20;\n' "$host" > "$env_dir/Compass/Database/Connection.con"
    printf '[database]\r\nSQLEdition=Express Edition\r\n' > "$env_dir/Compass/Compass.ini"
    printf 'CREATE TABLE IF NOT EXISTS SchemaVersion (version INTEGER)\nGO\nINSERT INTO SchemaVersion VALUES (2)\nGO\n' > "$env_dir/Compass/Database/compassDB1.sql"
    printf '[SETTINGS]\r\nComm Server Address=127.0.0.1\r\n' > "$env_dir/Windows/Frontshell.ini"
    # Mono's own configuration sends kernel32.dll to its runtime: here it goes to the stand-in.
    sed '/<dllmap dll="i:kernel32.dll">/,/<\/dllmap>/d' /etc/mono/config > "$env_dir/mono-config"
fi

for lib in kernel32 shlwapi; do
    if [ ! -f "$stubs/native/lib/lib$lib.so" ] || [ "$stubs/native/$lib.c" -nt "$stubs/native/lib/lib$lib.so" ]; then
        mkdir -p "$stubs/native/lib"
        gcc -shared -fPIC -o "$stubs/native/lib/lib$lib.so" "$stubs/native/$lib.c"
    fi
done

export COMPASS_ENV="$env_dir"
export windir="$env_dir\\Windows"
export MONO_IOMAP=all
export MONO_CONFIG="$env_dir/mono-config"
export MONO_REGISTRY_PATH="$env_dir/registry"
export ODBCINI="$env_dir/odbc.ini"
export LD_LIBRARY_PATH="$stubs/native/lib${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
