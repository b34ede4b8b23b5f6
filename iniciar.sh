#!/usr/bin/env bash
# Inicia los servidores de prueba de stubs/ (SQL Server y servidor de actualizaciones) y el programa
# bajo Mono en la carpeta de trabajo, con http_proxy apuntando al servidor de actualizaciones.
# Uso: ./iniciar.sh [argumento]   (con un argumento el programa analiza al abrir)
# Variables: DATOS (carpeta con trabajo/, servidor/ y bases/; por omision ./datos), PUERTO_SQL, PUERTO_HTTP.
set -euo pipefail
raiz=$(cd "$(dirname "$0")" && pwd)
datos=${DATOS:-$raiz/datos}
puerto_sql=${PUERTO_SQL:-14330}
puerto_http=${PUERTO_HTTP:-18080}
dotnet build -v q "$raiz/src/FxAgro.vbproj" >/dev/null
dotnet build -v q "$raiz/stubs/Servidores/Servidores.vbproj" >/dev/null
mkdir -p "$datos/trabajo"
[ -d "$datos/servidor" ] || cp -r "$raiz/stubs/Servidores/Muestra" "$datos/servidor"
if [ ! -f "$datos/trabajo/conexiones.ini" ]; then
  # Clave "demo" guardada como la lee Encriptar_Decriptar: cada caracter mas 128, en ANSI
  printf '[Prueba]\r\nIPservidor=127.0.0.1,%s\r\nBdD=DEMO\r\nUser=sa\r\nPassword=\344\345\355\357\r\nPredeterminada=1\r\n' "$puerto_sql" > "$datos/trabajo/conexiones.ini"
fi
coproc servidores { exec dotnet "$raiz/stubs/Servidores/bin/Debug/net10.0/Servidores.dll" sql "$puerto_sql" "$datos/bases" sa demo http "$puerto_http" "$datos/servidor"; }
trap 'kill $servidores_PID' EXIT
read -r listo <&"${servidores[0]}"
cd "$datos/trabajo"
pantalla=(); [ -n "${DISPLAY:-}" ] || pantalla=(xvfb-run -a)
MONO_IOMAP=all http_proxy=http://127.0.0.1:$puerto_http "${pantalla[@]}" mono "$raiz/src/bin/Debug/net48/FxAgro.exe" "$@"
