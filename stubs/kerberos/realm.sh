#!/bin/bash
# Stand-in for Windows sign-in (Active Directory / Kerberos): a local MIT Kerberos realm on this machine.
#
# The agent's "Integrated Security=True" connections (login window, Configurare tab: listing the databases of a
# server) make Mono's System.Data.SqlClient ask GSSAPI for a Kerberos ticket to the SQL Server's service
# principal name (SPN) and send the token inside LOGIN7. This script sets up what a Windows domain gives a
# Windows machine: a KDC, a signed-in user with a ticket, and the SQL Server service keys in a keytab that the
# SQL Server stand-in (stubs/sqlserver) reads to accept the token. It uses only Debian's packages
# (krb5-kdc, krb5-admin-server, krb5-user) and is idempotent: running it again keeps the realm, the keys and
# the keytab, adds what is missing, restarts nothing that runs, and renews the user's ticket.
#
# Usage (as root):
#   stubs/kerberos/realm.sh [-k KEYTAB] [-u USER] [-p PASSWORD] [PORT|INSTANCE]...
#     PORT|INSTANCE  what follows the colon in the SPNs MSSQLSvc/<host>:<port|instance> (lower case), one per
#                    stand-in port or instance name; <host> is each of localhost, $(hostname) and $(hostname -f).
#                    MSSQLSvc/<host> (no port: a Data Source without port or instance) is always added.
#                    Default: 1433 SQLEXPRESS.
#     -k KEYTAB      keytab file for the service keys (default /etc/krb5.keytab, the system default keytab, which
#                    GSSAPI acceptors read without KRB5_KTNAME; another path needs KRB5_KTNAME=KEYTAB for the server)
#     -u USER        the signed-in user (default: the user running the script, i.e. root)
#     -p PASSWORD    the user's Kerberos password, one word (default: $KRB5_USER_PASSWORD or "autominder")
#   Environment: REALM (default AUTOMINDER.TEST).
#
# Afterwards: `klist` shows USER@REALM's ticket in the default credential cache (KRB5CCNAME, else
# /tmp/krb5cc_<uid>); `kdestroy` signs out (SqlClient then fails with "Cannot authenticate using Kerberos...");
# run the script again (or `echo PASSWORD | kinit USER`) to sign in again.
# The KDC runs as a background daemon (pid in /run/krb5kdc.pid), listening on port 88 (UDP and TCP).
set -euo pipefail
export DEBIAN_FRONTEND=noninteractive

REALM=${REALM:-AUTOMINDER.TEST}
KEYTAB=/etc/krb5.keytab
KUSER=$(id -un)
PASSWORD=${KRB5_USER_PASSWORD:-autominder}
while getopts "k:u:p:h" opt; do
    case $opt in
        k) KEYTAB=$OPTARG ;;
        u) KUSER=$OPTARG ;;
        p) PASSWORD=$OPTARG ;;
        *) sed -n '2,/^set -e/p' "$0" | sed '$d; s/^# \{0,1\}//'; exit 2 ;;
    esac
done
shift $((OPTIND - 1))
POSTFIXES=("$@")
[ ${#POSTFIXES[@]} -gt 0 ] || POSTFIXES=(1433 SQLEXPRESS)
[ "$(id -u)" = 0 ] || { echo "realm.sh: run as root" >&2; exit 1; }

# 1. Packages (already installed on this machine; installed quietly when missing).
if ! command -v krb5kdc >/dev/null || ! command -v kadmin.local >/dev/null || ! command -v kinit >/dev/null; then
    apt-get install -y -q krb5-kdc krb5-admin-server krb5-user >/dev/null
fi

# 2. Configuration: the client side (/etc/krb5.conf) and the KDC (/etc/krb5kdc/kdc.conf).
HOST=$(hostname)
FQDN=$(hostname -f 2>/dev/null || echo "$HOST")
DOMAIN=${REALM,,}
cat >/etc/krb5.conf <<EOF
# Written by stubs/kerberos/realm.sh: local realm standing in for Windows sign-in.
[libdefaults]
    default_realm = $REALM
    dns_lookup_kdc = false
    dns_lookup_realm = false
    dns_canonicalize_hostname = false
    rdns = false
    forwardable = true
    ticket_lifetime = 24h
    renew_lifetime = 7d

[realms]
    $REALM = {
        kdc = 127.0.0.1:88
        admin_server = 127.0.0.1
        default_domain = $DOMAIN
    }

[domain_realm]
    localhost = $REALM
    $HOST = $REALM
    $FQDN = $REALM
    .$DOMAIN = $REALM
EOF
mkdir -p /etc/krb5kdc /var/lib/krb5kdc
chmod 700 /var/lib/krb5kdc
cat >/etc/krb5kdc/kdc.conf <<EOF
# Written by stubs/kerberos/realm.sh.
[kdcdefaults]
    kdc_ports = 88
    kdc_tcp_ports = 88

[realms]
    $REALM = {
        database_name = /var/lib/krb5kdc/principal
        key_stash_file = /etc/krb5kdc/stash
        acl_file = /etc/krb5kdc/kadm5.acl
        max_life = 24h 0m 0s
        max_renewable_life = 7d 0h 0m 0s
        default_principal_flags = +preauth
    }

[logging]
    kdc = FILE:/var/log/krb5kdc.log
EOF
[ -f /etc/krb5kdc/kadm5.acl ] || echo "*/admin@$REALM *" >/etc/krb5kdc/kadm5.acl

# 3. The KDC database, with a random master password kept only in the stash file.
if [ ! -f /var/lib/krb5kdc/principal ]; then
    kdb5_util create -s -r "$REALM" -P "$(head -c 24 /dev/urandom | base64)" >/dev/null
fi

# 4. The KDC daemon (no systemd here: started directly; it forks into the background).
kdc_running() {
    local pid
    pid=$(cat /run/krb5kdc.pid 2>/dev/null) && [ -n "$pid" ] && grep -qs krb5kdc "/proc/$pid/cmdline" &&
        ! grep -qs '^State:[[:space:]]*Z' "/proc/$pid/status"
}
if ! kdc_running; then
    rm -f /run/krb5kdc.pid
    krb5kdc -P /run/krb5kdc.pid
    for _ in $(seq 50); do kdc_running && break; sleep 0.1; done
    kdc_running || { echo "realm.sh: krb5kdc did not start (see /var/log/krb5kdc.log)" >&2; exit 1; }
fi

kadm() { kadmin.local -r "$REALM" -q "$1" 2>&1 | grep -v '^Authenticating as principal' || true; }
has_princ() { kadmin.local -r "$REALM" -q "getprinc $1" 2>/dev/null | grep -q '^Principal:'; }

# 5. The user: created with the password, or given the password again.
if has_princ "$KUSER"; then
    kadm "cpw -pw $PASSWORD $KUSER" >/dev/null
else
    kadm "addprinc -pw $PASSWORD $KUSER" >/dev/null
fi

# 6. The SQL Server service principals, one per host name form and port/instance, and the keytab.
#    -norandkey exports the existing keys, so keytabs and tickets made earlier stay valid.
#    Mono's SqlClient lower-cases the whole Data Source, so the SPNs are in lower case: `.\SQLEXPRESS` asks for
#    MSSQLSvc/localhost:sqlexpress, `VM\SQLEXPRESS` for MSSQLSvc/vm:sqlexpress, `localhost,1433` and
#    `127.0.0.1,1433` for MSSQLSvc/localhost:1433, `vm,1433` for MSSQLSvc/vm:1433, and a bare host name (`.`,
#    `(local)`, `localhost`, `vm`: port 1433) for MSSQLSvc/localhost or MSSQLSvc/vm, without a port.
SPNS=()
for h in localhost "${HOST,,}" "${FQDN,,}"; do
    for p in "" "${POSTFIXES[@],,}"; do
        s="MSSQLSvc/$h${p:+:$p}"
        case " ${SPNS[*]-} " in *" $s "*) continue ;; esac
        SPNS+=("$s")
        has_princ "$s" || kadm "addprinc -randkey $s" >/dev/null
    done
done
for s in "${SPNS[@]}"; do
    if ! klist -k "$KEYTAB" 2>/dev/null | grep -q " $s@$REALM\$"; then
        kadm "ktadd -norandkey -k $KEYTAB $s" >/dev/null
    fi
done
chmod 600 "$KEYTAB"

# 7. Sign the user in (ticket-granting ticket in the default credential cache).
if [ "$KUSER" = "$(id -un)" ]; then
    for try in $(seq 30); do   # the KDC may still be opening its sockets
        printf '%s\n' "$PASSWORD" | kinit "$KUSER@$REALM" >/dev/null 2>&1 && break
        [ "$try" = 30 ] && { printf '%s\n' "$PASSWORD" | kinit "$KUSER@$REALM" >/dev/null; exit 1; }
        sleep 0.2
    done
else
    echo "realm.sh: sign in as $KUSER with: echo PASSWORD | kinit $KUSER@$REALM" >&2
fi

echo "realm:   $REALM (KDC pid $(cat /run/krb5kdc.pid), 127.0.0.1:88)"
echo "user:    $KUSER@$REALM"
echo "keytab:  $KEYTAB"
printf 'spn:     %s\n' "${SPNS[@]}"
[ "$KUSER" = "$(id -un)" ] && klist | sed -n 's/^Ticket cache: /ccache:  /p'
exit 0
