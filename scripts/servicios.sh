# Sourced by test.sh and start.sh: installs what is missing and starts the services.
# PG_PORT (15432), TDS_PORT (14330), PAC_PORT (8089) and AZURITE_PORT (10000) may be set to run a second copy.
# SMTP_PORT (26, the port the code's SmtpClient uses) and MAILDEV_WEB (1080): the mail sink.
set -e
RAIZ=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
PG_PORT=${PG_PORT:-15432}
TDS_PORT=${TDS_PORT:-14330}
PAC_PORT=${PAC_PORT:-8089}
AZURITE_PORT=${AZURITE_PORT:-10000}
SMTP_PORT=${SMTP_PORT:-26}
export MAILDEV_WEB=${MAILDEV_WEB:-1080}
PGBIN=/usr/lib/postgresql/15/bin
VAR="$RAIZ/.var"
mkdir -p "$VAR"

instalar() {
  local faltan=""
  command -v mono >/dev/null || faltan="$faltan mono-devel"
  command -v xvfb-run >/dev/null || faltan="$faltan xvfb"
  [ -x "$PGBIN/initdb" ] || faltan="$faltan postgresql"
  command -v xauth >/dev/null || faltan="$faltan xauth"
  command -v npm >/dev/null || faltan="$faltan npm"
  command -v openssl >/dev/null || faltan="$faltan openssl"
  if [ -n "$faltan" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $faltan >/dev/null
  fi
}

iniciar_postgres() {
  local datos="$VAR/pgdata"
  if [ ! -s "$datos/PG_VERSION" ]; then
    mkdir -p "$datos"; chown postgres "$datos"
    su postgres -c "$PGBIN/initdb -D '$datos' -A trust -E UTF8 --locale=C.UTF-8" >/dev/null
  fi
  chown -R postgres "$datos"
  if ! su postgres -c "$PGBIN/pg_ctl -D '$datos' status" >/dev/null 2>&1; then
    su postgres -c "$PGBIN/pg_ctl -D '$datos' -o '-p $PG_PORT -k /tmp -c listen_addresses=127.0.0.1' -l '$datos/postgres.log' -w start" >/dev/null
  fi
}

# Creates the database from db/schema.sql and db/seed.sql (again when $1 is "nueva").
cargar_base() {
  local psql="psql -h 127.0.0.1 -p $PG_PORT -U postgres -q -v ON_ERROR_STOP=1"
  if [ "$1" = nueva ]; then $psql -d postgres -c "DROP DATABASE IF EXISTS torrevio WITH (FORCE)" >/dev/null; fi
  if ! $psql -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname='torrevio'" | grep -q 1; then
    $psql -d postgres -c "CREATE DATABASE torrevio" >/dev/null
    $psql -d postgres -c "ALTER DATABASE torrevio SET search_path = dbo, public" >/dev/null
    $psql -d torrevio -f "$RAIZ/db/schema.sql" >/dev/null
    $psql -d torrevio -f "$RAIZ/db/seed.sql" >/dev/null
  fi
}

# Builds and starts a .NET stand-in of stubs/ in the background: $1 folder, $2 port, $3 program.
iniciar_standin() {
  local carpeta="$RAIZ/stubs/$1"
  dotnet build "$carpeta" -v q -nologo >"$VAR/$1.build.log" 2>&1 || { cat "$VAR/$1.build.log"; return 1; }
  if [ -f "$VAR/$1.pid" ]; then kill "$(cat "$VAR/$1.pid")" 2>/dev/null || true; fi
  dotnet "$carpeta/bin/Debug/net10.0/$3.dll" "$2" >"$VAR/$1.log" 2>&1 &
  echo $! >"$VAR/$1.pid"
  for i in $(seq 1 100); do
    (exec 3<>/dev/tcp/127.0.0.1/$2) 2>/dev/null && return 0
    sleep 0.2
  done
  echo "$1 no arrancó en el puerto $2"; cat "$VAR/$1.log"; return 1
}

# The SMTP sink (npm maildev, installed once into .var/npm): what it receives is listed as JSON
# at http://127.0.0.1:$MAILDEV_WEB/email. It offers STARTTLS with a certificate for 127.0.0.1 made
# once into .var/smtp, which Mono's user trust store (new-certs, read by its TLS) is given, so a
# client that checks the certificate accepts the sink. Mono's SmtpClient speaks TLS 1.0, which
# Node's OpenSSL accepts only at security level 0.
iniciar_maildev() {
  [ -x "$VAR/npm/node_modules/.bin/maildev" ] || npm install --prefix "$VAR/npm" --no-audit --no-fund -s maildev@2 >"$VAR/npm.log" 2>&1 || { cat "$VAR/npm.log"; return 1; }
  if [ -f "$VAR/maildev.pid" ]; then kill "$(cat "$VAR/maildev.pid")" 2>/dev/null || true; fi
  local tls="$VAR/smtp" confianza="${XDG_CONFIG_HOME:-$HOME/.config}/.mono/new-certs/Trust"
  if [ ! -s "$tls/cert.pem" ]; then
    mkdir -p "$tls"
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -keyout "$tls/key.pem" -out "$tls/cert.pem" \
      -subj "/CN=127.0.0.1/OU=torreVio $(echo "$RAIZ" | md5sum | cut -c1-12)" -addext "subjectAltName=IP:127.0.0.1" >/dev/null 2>&1
  fi
  mkdir -p "$confianza"
  cp "$tls/cert.pem" "$confianza/$(openssl x509 -hash -noout -in "$tls/cert.pem").0"
  NODE_OPTIONS="--tls-cipher-list=DEFAULT@SECLEVEL=0" "$VAR/npm/node_modules/.bin/maildev" -s "$SMTP_PORT" -w "$MAILDEV_WEB" --ip 127.0.0.1 \
    --incoming-cert "$tls/cert.pem" --incoming-key "$tls/key.pem" >"$VAR/maildev.log" 2>&1 &
  echo $! >"$VAR/maildev.pid"
  for i in $(seq 1 100); do
    (exec 3<>/dev/tcp/127.0.0.1/$MAILDEV_WEB) 2>/dev/null && return 0
    sleep 0.2
  done
  echo "maildev no arrancó en el puerto $SMTP_PORT"; cat "$VAR/maildev.log"; return 1
}

# Azure Blob Storage emulator (npm azurite), blob service only, in memory, on 127.0.0.1:$AZURITE_PORT.
iniciar_azurite() {
  local dir="$VAR/azurite"
  [ -x "$dir/node_modules/.bin/azurite-blob" ] || npm install --prefix "$dir" --no-audit --no-fund -s azurite@3.37.0 >/dev/null
  if [ -f "$VAR/azurite.pid" ]; then kill "$(cat "$VAR/azurite.pid")" 2>/dev/null || true; fi
  "$dir/node_modules/.bin/azurite-blob" --blobHost 127.0.0.1 --blobPort "$AZURITE_PORT" --inMemoryPersistence --skipApiVersionCheck --silent >"$VAR/azurite.log" 2>&1 &
  echo $! >"$VAR/azurite.pid"
  for i in $(seq 1 100); do
    (exec 3<>/dev/tcp/127.0.0.1/$AZURITE_PORT) 2>/dev/null && break
    sleep 0.2
  done
  export TORREVIO_BLOBS="DefaultEndpointsProtocol=http;AccountName=devstoreaccount1;AccountKey=Eby8vdM02xNOcqFlqUwJPLlmEtlCDXJ1OUzFT50uSRZ6IFsuFq2UVErCz4I6tq/K1SZFPTOtr/KBHBeksoGMGw==;BlobEndpoint=http://127.0.0.1:$AZURITE_PORT/devstoreaccount1;"
}

iniciar_servicios() {
  instalar
  iniciar_postgres
  cargar_base "$1"
  export PG_CNN="Host=127.0.0.1;Port=$PG_PORT;Username=postgres;Database=torrevio;Pooling=false"
  [ -d "$RAIZ/stubs/SqlServer" ] && iniciar_standin SqlServer "$TDS_PORT" SqlServer
  [ -d "$RAIZ/stubs/Pac" ] && PAC_DATA="$VAR/pac" iniciar_standin Pac "$PAC_PORT" Pac
  iniciar_azurite
  iniciar_maildev
  export TORREVIO_PAC="http://127.0.0.1:$PAC_PORT/"
  export TORREVIO_CNN="Server=127.0.0.1,$TDS_PORT;Database=torrevio;User Id=sa;Password=torrevio;Encrypt=false"
  export MONO_IOMAP=all LANG=es_MX.UTF-8
}

detener_servicios() {
  for s in SqlServer Pac azurite maildev; do
    if [ -f "$VAR/$s.pid" ]; then
      local pid; pid=$(cat "$VAR/$s.pid"); kill "$pid" 2>/dev/null || true
      for i in $(seq 1 25); do kill -0 "$pid" 2>/dev/null || break; sleep 0.2; done
      kill -9 "$pid" 2>/dev/null || true; rm -f "$VAR/$s.pid"
    fi
  done
  su postgres -c "$PGBIN/pg_ctl -D '$VAR/pgdata' -m fast -w stop" >/dev/null 2>&1 || true
}
