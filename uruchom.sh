#!/usr/bin/env bash
# Uruchamia program tutaj z zastępstwami ze stubs/: baza firmy w PostgreSQL (zakładana, gdy jej brak),
# serwer HRAppki na 127.0.0.1:$HRAPPKA_PORT i parametry programu w rejestrze Mono wskazujące na nie.
set -euo pipefail
cd "$(dirname "$0")"
export BAZA=${BAZA:-optima_dorrelor} HRAPPKA_PORT=${HRAPPKA_PORT:-18080}
dotnet build -v q -nologo JKImportDorreLor.sln >/dev/null
pg_isready -q || pg_ctlcluster 15 main restart
PGPASSWORD=optima psql -h localhost -U optima -d "$BAZA" -c "SELECT 1" >/dev/null 2>&1 || bash stubs/baza.sh
ustaw_parametr() {  # nazwa wartość: wpis w rejestrze Mono (HKCU\Software\JK\JKImportDorreLorHRAPPKA)
  local plik=~/.mono/registry/CurrentUser/software/jk/jkimportdorrelorhrappka/values.xml
  mkdir -p "$(dirname "$plik")"
  [ -f "$plik" ] || printf '<values>\n</values>\n' >"$plik"
  sed -z -i "s|<value name=\"$1\"[^>]*>[^<]*</value>\n\?||; s|</values>|<value name=\"$1\" type=\"string\">$2</value>\n</values>|" "$plik"
}
ustaw_parametr "Połączenie z bazą danych firmy (SQL Server)" "Server=localhost;Database=$BAZA;User Id=optima;Password=optima"
ustaw_parametr "Adres API HRAppki" "http://127.0.0.1:$HRAPPKA_PORT/"
mono stubs/HRAppka/bin/Debug/net48/HRAppkaSerwer.exe "$HRAPPKA_PORT" stubs/HRAppka/dane.json >/dev/null &
trap 'kill $! 2>/dev/null' EXIT
mono src/bin/Debug/net48/JKImportDorreLorHRAPPKA.exe
