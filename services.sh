#!/bin/sh
# Starts (start) or stops (stop) the two web services on http://localhost/:
# /TransferSecureSvc/Transfer.asmx and /wsattivazione/attivazione.asmx (the stand-in that
# GestioneAttivazioni calls), with mono-fastcgi-server4 behind nginx-light. Runtime files go to
# /tmp/transfer-services.
cd "$(dirname "$0")"
root=$(pwd)
run=/tmp/transfer-services
case "$1" in
start)
    mkdir -p $run stubs/wsattivazione/App_Data
    cp -n stubs/wsattivazione/attivazioni.txt stubs/wsattivazione/App_Data/
    cat > $run/nginx.conf <<CONF
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run;
    fastcgi_temp_path $run;
    server {
        listen 127.0.0.1:80;
        location / {
            root $root;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
    fastcgi-mono-server4 /applications=/TransferSecureSvc:$root/TransferSecureSvc,/wsattivazione:$root/stubs/wsattivazione \
        /socket=tcp:127.0.0.1:9000 > $run/fastcgi.log 2>&1 &
    echo $! > $run/fastcgi.pid
    nginx -c $run/nginx.conf
    for i in $(seq 60); do
        curl -sf -o /dev/null http://localhost/wsattivazione/attivazione.asmx?wsdl && break
        sleep 1
    done
    ;;
stop)
    nginx -c $run/nginx.conf -s stop
    kill $(cat $run/fastcgi.pid)
    ;;
*)
    echo "usage: $0 start|stop"; exit 2
    ;;
esac
