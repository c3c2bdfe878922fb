#!/usr/bin/env bash
# Starts the built program under Mono in the installed environment of stubs/env.sh, passing its
# arguments on (for example /server=... /database=..., /Encrypt, /Decrypt, /DSN, /s).
. "$(dirname "${BASH_SOURCE[0]}")/env.sh" ""
exec mono "$stubs/../DatabaseManagementUtility/src/bin/Debug/net48/DatabaseManagementUtility.exe" "$@"
