CREATE TABLE version (fecha TEXT);
CREATE TABLE logupdaterusos (ip TEXT, mac TEXT, equipo TEXT, evento TEXT);
