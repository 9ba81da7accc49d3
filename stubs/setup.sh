#!/usr/bin/env bash
# Machine setup, idempotent, as root: Mono with the class libraries that the programs and the
# net48 test host load, FreeTDS's tsql, and a local Kerberos realm (the stand-in for a Windows
# domain) with principals for the current user and MSSQLSvc/localhost, so that
# `integrated security=sspi` works unchanged.
set -e
REALM=BACKEND.TEST
USER_NAME=$(id -un)
if [ ! -f /usr/lib/mono/4.5/Facades/netstandard.dll ] || ! command -v tsql >/dev/null || ! command -v krb5kdc >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-devel krb5-kdc krb5-admin-server krb5-user freetds-bin >/dev/null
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
# A KDC that answers is kept, else one is started; it answers a moment after it forks, so kinit
# is tried for up to ten seconds.
if ! echo backend | kinit $USER_NAME >/dev/null 2>&1; then
  krb5kdc
  for i in $(seq 20); do echo backend | kinit $USER_NAME >/dev/null 2>&1 && break; sleep 0.5; done
fi
echo backend | kinit $USER_NAME >/dev/null
klist | head -2
