#!/usr/bin/env bash
# Starts Adm Tools under Mono with what it needs from stubs/: the SQL Server stand-in (started
# when nothing listens on its port), PUBLIC for the settings file, MONO_IOMAP for the code's
# backslash paths, and the licence server's connection pointed at the stand-in's isiLic.
set -e
cd "$(dirname "$0")"
dotnet build AdmTools.sln -v q -nologo
PORTA=${PORTA:-1433}
DADOS=${DADOS:-$HOME/admtools/dados}
export PUBLIC=${PUBLIC:-$HOME/admtools/public}
mkdir -p "$DADOS" "$PUBLIC"
if ! (exec 3<>/dev/tcp/127.0.0.1/$PORTA) 2>/dev/null; then
  mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe "$DADOS" "$PORTA" >> "$DADOS/servidor.log" 2>&1 &
  for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$PORTA) 2>/dev/null && break; sleep 0.2; done
fi
export MONO_IOMAP=all
export LICENCA_LIGACAO=${LICENCA_LIGACAO:-"Data Source=127.0.0.1,$PORTA;Initial Catalog=isiLic;User ID=sa;Password=sa"}
exec mono 001_AdmTools/src/bin/Debug/net48/AdmTools.exe
