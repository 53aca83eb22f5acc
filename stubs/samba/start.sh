#!/bin/bash
# Stand-in host for Active Directory: Debian's samba-ad-dc, a real AD domain controller, on loopback only.
# Installs it if missing, provisions the domain once into its own folder, starts samba in the background
# (found running next time), waits until LDAP answers and seeds a few OUs, users, a group, a computer and a contact.
# Settings: SECURITY_AD_REALM (EXAMPLE.TEST), SECURITY_AD_DOMAIN (EXAMPLE), SECURITY_AD_PASSWORD (Security#1),
# SECURITY_AD_DIR (.run/samba in the repo). The DC is dc1 (NetBIOS DC1); LDAP on 127.0.0.1:389 and ::1:389.
set -e
REALM=${SECURITY_AD_REALM:-EXAMPLE.TEST}
DOMAIN=${SECURITY_AD_DOMAIN:-EXAMPLE}
PASS=${SECURITY_AD_PASSWORD:-Security#1}
DIR=${SECURITY_AD_DIR:-$(cd "$(dirname "$0")/../.." && pwd)/.run/samba}
BASE=DC=${REALM,,}; BASE=${BASE//./,DC=}
CONF=$DIR/etc/smb.conf
ask() { ldapsearch -x -H ldap://127.0.0.1 -D "$DOMAIN\\Administrator" -w "$PASS" -s base -b "$BASE" dn >/dev/null 2>&1; }
PKGS="samba-ad-dc samba-ad-provision ldap-utils"
if ! dpkg -s $PKGS >/dev/null 2>&1; then
  export DEBIAN_FRONTEND=noninteractive
  apt-get install -y --no-install-recommends $PKGS || { apt-get update && apt-get install -y --no-install-recommends $PKGS; }
fi
if ask; then
  echo "samba AD already running: $BASE"
else
  if [ ! -f "$DIR/provisioned" ]; then
    rm -rf "$DIR"; mkdir -p "$DIR"
    samba-tool domain provision --realm="$REALM" --domain="$DOMAIN" --server-role=dc --dns-backend=NONE \
      --host-name=dc1 --adminpass="$PASS" --targetdir="$DIR" \
      --option="interfaces=lo" --option="bind interfaces only=yes" > "$DIR/provision.log" 2>&1 \
      || { tail -20 "$DIR/provision.log"; exit 1; }
    sed -i '/^\[global\]/a\	ldap server require strong auth = no' "$CONF"
    touch "$DIR/provisioned"
  fi
  # the DC's audit of directory, group and password changes, as JSON lines in samba.log (the event log stand-in reads them)
  grep -q dsdb_json_audit "$CONF" || sed -i '/^\[global\]/a\	log level = 1 dsdb_json_audit:5 dsdb_group_json_audit:5 dsdb_password_json_audit:5' "$CONF"
  setsid samba -s "$CONF" -i -M single > "$DIR/samba.log" 2>&1 < /dev/null &
  echo $! > "$DIR/samba.pid"
  for i in $(seq 60); do ask && break; sleep 1; done
  ask || { tail -20 "$DIR/samba.log"; exit 1; }
  echo "samba AD started: $BASE (pid $(cat "$DIR/samba.pid"), log $DIR/samba.log)"
fi
if [ ! -f "$DIR/seeded" ]; then
  T() { samba-tool "$@" -s "$CONF" >> "$DIR/seed.log" 2>&1 || { tail -5 "$DIR/seed.log"; exit 1; }; }
  T ou add "OU=Sales,$BASE"; T ou add "OU=Staff,$BASE"
  T user add alice "Alice#Pass1" --given-name=Alice --surname=Smith --userou=OU=Sales --mail-address="alice@${REALM,,}"
  T user add bob "Bob#Pass1" --given-name=Bob --surname=Brown --userou=OU=Staff
  T group add SalesTeam --groupou=OU=Sales; T group addmembers SalesTeam alice,bob
  T computer add WS01 --computerou=OU=Staff
  T contact add "Carol Contact" --ou=OU=Sales --mail-address=carol@example.org
  touch "$DIR/seeded"
fi
