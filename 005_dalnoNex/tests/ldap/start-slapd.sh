#!/usr/bin/env bash
# Starts Debian's slapd on 127.0.0.1:389 with a small directory for this machine's domain, as the
# Active Directory lookups of part 005 expect it: computers under DC=<host>,DC=local and the user
# running the lookups under DC=<host>,DC=com. Run dir: $1 (default /tmp/005-slapd). Needs root (port 389).
set -eu
here="$(cd "$(dirname "$0")" && pwd)"
run="${1:-/tmp/005-slapd}"
domain="$(hostname -s)"
user="${USER:-$(id -un)}"
if [ -f "$run/slapd.pid" ] && kill -0 "$(cat "$run/slapd.pid")" 2>/dev/null; then exit 0; fi
rm -rf "$run" && mkdir -p "$run/local" "$run/com"
cat > "$run/slapd.conf" <<CONF
include /etc/ldap/schema/core.schema
include $here/ad.schema
pidfile $run/slapd.pid
modulepath /usr/lib/ldap
moduleload back_mdb
database mdb
suffix "dc=$domain,dc=local"
directory $run/local
database mdb
suffix "dc=$domain,dc=com"
directory $run/com
CONF
slapadd -q -f "$run/slapd.conf" -b "dc=$domain,dc=local" <<LDIF
dn: dc=$domain,dc=local
objectClass: dcObject
objectClass: organization
dc: $domain
o: $domain

dn: cn=PC01,dc=$domain,dc=local
objectClass: computer
cn: PC01
sAMAccountName: PC01\$

dn: cn=PC02,dc=$domain,dc=local
objectClass: computer
cn: PC02
sAMAccountName: PC02\$
LDIF
slapadd -q -f "$run/slapd.conf" -b "dc=$domain,dc=com" <<LDIF
dn: dc=$domain,dc=com
objectClass: dcObject
objectClass: organization
dc: $domain
o: $domain

dn: cn=$user,dc=$domain,dc=com
objectClass: user
cn: $user
sAMAccountName: $user
department: Geotechnics
description: Site engineer
LDIF
slapd -f "$run/slapd.conf" -h "ldap://127.0.0.1:389/"
