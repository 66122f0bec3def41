#!/usr/bin/env bash
# Serves the example site on 127.0.0.1:$PORT (default 8080) with fastcgi-mono-server4 on
# 127.0.0.1:$FASTCGI_PORT (default 9000) behind nginx: `serve.sh start` or `serve.sh stop`.
set -eu
cd "$(dirname "$0")"
PORT=${PORT:-8080} FASTCGI_PORT=${FASTCGI_PORT:-9000}
case "${1:-start}" in
start)
    fastcgi-mono-server4 /applications=/:"$PWD" /socket=tcp:127.0.0.1:"$FASTCGI_PORT" >/tmp/mywebtools-example-fastcgi.log 2>&1 &
    echo $! >/tmp/mywebtools-example-fastcgi.pid
    sed "s#ROOT#$PWD#; s#FASTCGI_PORT#$FASTCGI_PORT#; s#PORT#$PORT#" nginx.conf >/tmp/mywebtools-example-nginx.conf
    nginx -c /tmp/mywebtools-example-nginx.conf ;;
stop)
    nginx -c /tmp/mywebtools-example-nginx.conf -s stop || true
    kill "$(cat /tmp/mywebtools-example-fastcgi.pid)" || true ;;
esac
