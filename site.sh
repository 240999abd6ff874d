#!/bin/bash
# Builds the module and the DNN stand-in, lays the site out as DNN installs a module and serves it
# with fastcgi-mono-server4 behind nginx on 127.0.0.1, port $HITCOUNTER_PORT (8080 unless set).
#   bash site.sh        serves site/www until stopped (Ctrl-C); its counts are kept between starts
#   bash site.sh test   serves a fresh site/test while all the tests run, then stops
set -e
cd "$(dirname "$0")"
port=${HITCOUNTER_PORT:-8080}
www=$PWD/site/www
if [ "$1" = test ]; then www=$PWD/site/test; rm -rf "$www"; fi
run=$www.run
out=tests/bin/Release/net48
dotnet build tests -c Release -nologo -v q
rm -rf "$www/bin" "$www/DesktopModules" "$run"
mkdir -p "$www/bin" "$www/controls" "$www/DesktopModules/HitCounter" "$www/App_Data" "$www/Portals/0" "$run"
cp $out/IxbeDorModulesHitCounter.dll $out/DotNetNuke.dll "$www/bin/"
cp stubs/site/Default.aspx stubs/site/web.config "$www/"
cp stubs/site/TextEditor.ascx "$www/controls/"
cp -r src/*.ascx src/*.aspx src/HitCounter.dnn src/App_LocalResources "$www/DesktopModules/HitCounter/"
if [ "$1" = test ]; then cp $out/IxbeDorModulesHitCounter.Tests.dll "$www/bin/"; cp tests/CacheProbe.aspx "$www/"; fi
cat > "$run/nginx.conf" <<CONF
user root;
daemon off;
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
  access_log off;
  client_body_temp_path $run;
  fastcgi_temp_path $run;
  server {
    listen 127.0.0.1:$port;
    root $www;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$((port + 1));
    }
  }
}
CONF
trap 'kill $(jobs -p) 2>/dev/null' EXIT
fastcgi-mono-server4 /applications=/:"$www" /socket=tcp:127.0.0.1:$((port + 1)) > "$run/fastcgi.log" 2>&1 &
nginx -c "$run/nginx.conf" &
url=http://127.0.0.1:$port
echo "The first tab: $url/Default.aspx?tabid=1"
if [ "$1" != test ]; then wait; exit; fi
# The first request compiles the pages: wait for the site to answer.
for i in $(seq 60); do curl -sf -o /dev/null "$url/Default.aspx?tabid=1" && break; sleep 2; done
HITCOUNTER_URL=$url HITCOUNTER_SITE=$www dotnet test tests -c Release --no-build
