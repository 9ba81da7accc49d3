#!/usr/bin/env bash
# Machine setup, idempotent, as root: Mono and the class libraries the programs load, FreeTDS's
# tsql, and a local Kerberos realm (the stand-in for a Windows domain) with principals for the
# current user and MSSQLSvc/localhost, so that `integrated security=sspi` works unchanged.
set -e
REALM=BACKEND.TEST
USER_NAME=$(id -un)
if ! command -v mono >/dev/null || ! command -v tsql >/dev/null || ! command -v krb5kdc >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-runtime libmono-system-web-services4.0-cil \
    libmono-system-data4.0-cil libmono-system-configuration4.0-cil libmono-system-xml4.0-cil \
    krb5-kdc krb5-admin-server krb5-user freetds-bin >/dev/null
fi
cat > /etc/krb5.conf <<CONF
[libdefaults]
  default_realm = $REALM
  dns_canonicalize_hostname = false
  rdns = false
[realms]
  $REALM = {
    kdc = 127.0.0.1
  }
CONF
if [ ! -f /var/lib/krb5kdc/principal ]; then
  kdb5_util create -s -r $REALM -P "$(head -c 12 /dev/urandom | base64)" >/dev/null
fi
kadmin.local -q "getprinc $USER_NAME" 2>/dev/null | grep -q Principal || kadmin.local -q "addprinc -pw backend $USER_NAME" >/dev/null 2>&1
kadmin.local -q "getprinc MSSQLSvc/localhost" 2>/dev/null | grep -q Principal || kadmin.local -q "addprinc -randkey MSSQLSvc/localhost" >/dev/null 2>&1
pgrep -x krb5kdc >/dev/null || krb5kdc
echo backend | kinit $USER_NAME >/dev/null
klist | head -2
