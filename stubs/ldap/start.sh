#!/usr/bin/env bash
# Stands in for an Active Directory domain controller: starts OpenLDAP slapd on ldap://127.0.0.1:389/ with
# slapd.conf, ad.schema and users.ldif of this folder, its data in a fresh temporary folder. Does nothing if it
# answers already. The OM library and the admin program reach it with LDAPHOSTNAME = localhost.
dir="$(cd "$(dirname "$0")" && pwd)"
data="${TMPDIR:-/tmp}/om-ldap"
ldapwhoami -x -H ldap://127.0.0.1:389/ -D "cn=Administrator,cn=Users,dc=local" -w 'Admin#1' >/dev/null 2>&1 && exit 0
# Debian's slapd package starts its own server on port 389: stop it, and ours from an earlier run.
service slapd stop >/dev/null 2>&1 || { [ -f /run/slapd/slapd.pid ] && kill "$(cat /run/slapd/slapd.pid)"; } 2>/dev/null || true
[ -f "$data/slapd.pid" ] && kill "$(cat "$data/slapd.pid")" 2>/dev/null && sleep 1
rm -rf "$data" && mkdir -p "$data/db"
sed -e "s|@DIR@|$dir|g" -e "s|@DATA@|$data|g" "$dir/slapd.conf" > "$data/slapd.conf"
slapadd -q -f "$data/slapd.conf" -l "$dir/users.ldif"
slapd -f "$data/slapd.conf" -h ldap://127.0.0.1:389/
for i in $(seq 20); do
  ldapwhoami -x -H ldap://127.0.0.1:389/ -D "cn=Administrator,cn=Users,dc=local" -w 'Admin#1' >/dev/null 2>&1 && exit 0
  sleep 0.5
done
echo "slapd (directory stand-in) did not start" >&2; exit 1
