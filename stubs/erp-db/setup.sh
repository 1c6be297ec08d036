#!/bin/bash
# Stand-in for the ERP's installation: the ERP folder with hw2000.ini and its data folders, the
# catalogs (schema.sql) in the running MariaDB (start-mariadb.sh), the user sytarel and the
# settings rows SytaRel reads (Stdrdwerte: one row per cEinst value, DienstPpt: backup plan).
# Usage: setup.sh [ERP folder, default /tmp/sytarel-erp]   (as root: mysql -uroot via the socket)
set -e
H=$(cd "$(dirname "$0")" && pwd)
E=$(realpath -m "${1:-/tmp/sytarel-erp}")
mkdir -p "$E"/Daten/{Temp,Impex,Briefe/Dokumente} "$E"/Backup
# modStammdaten keeps a copy of each sent table in TEMP beside the ERP folder (service in <ERP>/SytaRel)
mkdir -p "$(dirname "$E")/TEMP"
sed "/^;/!s#@ERP@#$E#g" "$H/hw2000.ini" > "$E/hw2000.ini"
[ "$(mysql -uroot -N -e "SELECT @@lower_case_table_names")" = 1 ] || echo "warning: MariaDB runs without lower_case_table_names=1 (use start-mariadb.sh)" >&2
mysql -uroot < "$H/schema.sql"
R() { printf "('%s','%s')," "$@"; }
W=$(R Ws_URL http://127.0.0.1:8733/TransferService.svc Ws_Firma_User 1000 Ws_Firma_PW sytarel \
  IsActive_Android -1 IsActive_Backup 0 AndroidEinst_ExpStammSQL -1 \
  GoogleCal_AutoSync 0 GoogleCal_syncIntervall 1 Google_KalenderSyncTage 30 GoogleCal_NextSyncToken 0 \
  eTermin_AutoSync -1 eTermin_SyncIntervall 1 eTermin_BasisUrl http://127.0.0.1:8744/ eTermin_SyncAktiv -1 eTermin_SyncTage 30 \
  eTermin_publicKey TD4wZCQxXj8= eTermin_privateKey TDk7P30gSDgxdA8OeA== \
  MWSt 19 LohnHptGrp 1 LohnGrp 1 LohnartNr 1 StdME Std ZahlZiel 14 KzAutoNum -1 AutoNumStep 10 ErloesGrp 1 \
  BelegHis_Taglohn -1 BelegHis_Projekt -1 BelegHis_Tage 365 BelegHis_Belegarten "Angebot;Auftrag;Rechnung" AndroidEinst_BuOMaxHisCount 5 AndroidEinst_MaterialEinsatz -1)
B=$(R Mo -1 Di -1 Mi -1 Do -1 Fr -1 Sa -1 So -1 StartZeit 02:00 Path "$E/Backup/" Instanzen 3 DumpExePath /usr/bin/)
i=0; for g in adressen projekt material auftrag wartung blgeinst daten arbeit briefe set rechnung liefers gutschr bestell angebot; do
  i=$((i+1)); B="$B$(R DB$i hw_$g)"; done
mysql -uroot <<SQL
CREATE OR REPLACE USER 'sytarel'@'localhost' IDENTIFIED BY 'sytarel';
CREATE OR REPLACE USER 'sytarel'@'127.0.0.1' IDENTIFIED BY 'sytarel';
GRANT ALL PRIVILEGES ON \`hw_%\`.* TO 'sytarel'@'localhost', 'sytarel'@'127.0.0.1';
REPLACE INTO hw_daten.Stdrdwerte(feld,Wert) VALUES ${W%,};
CREATE TEMPORARY TABLE hw_daten.b(Feld VARCHAR(50),Wert TEXT);
INSERT INTO hw_daten.b VALUES ${B%,};
REPLACE INTO hw_daten.DienstPpt(Feld,Wert,Grp) SELECT CONCAT('MySQLBackup_',Feld),Wert,'MySQLBackup' FROM hw_daten.b;
SQL
echo "ERP folder $E ready (hw2000.ini, catalogs hw_*, user sytarel)"
