-- Sample rows: two servers (SRV-WEB01 with changes of adatid 1 and 2, SRV-DB01 with one),
-- switch 1 'SW-CORE01' with two changes and other item 1 'UPS-01' with one.
USE szerverek;
DELETE FROM szerverek; DELETE FROM szerveradatok_valtozasa; DELETE FROM switch_valtozasa; DELETE FROM egyeb_valtozasa;
INSERT INTO szerverek (id, szerver) VALUES (1, 'SRV-WEB01'), (2, 'SRV-DB01');
INSERT INTO szerveradatok_valtozasa (szerverid, adatid, adat, ideje, gepnev, ipcim) VALUES
    (1, 1, '{\\rtf1\\ansi{\\fonttbl{\\f0 Calibri;}}\\f0\\fs22 RAM: 8 GB\\par}', '2026-10-01 09:00:00', 'ADMIN-PC', '127.0.0.1'),
    (1, 1, '{\\rtf1\\ansi{\\fonttbl{\\f0 Calibri;}}\\f0\\fs22 RAM: 16 GB\\par}', '2026-11-15 14:30:00', 'ADMIN-PC', '127.0.0.1'),
    (1, 2, '{\\rtf1\\ansi{\\fonttbl{\\f0 Calibri;}}\\f0\\fs22 OS: Debian 12\\par}', '2026-11-20 10:00:00', 'NOC-PC', '127.0.0.2'),
    (2, 1, '{\\rtf1\\ansi{\\fonttbl{\\f0 Calibri;}}\\f0\\fs22 RAM: 64 GB\\par}', '2026-09-05 08:15:00', 'ADMIN-PC', '127.0.0.1');
INSERT INTO switch_valtozasa (id, megnevezes, adatrtf, ideje, gepnev, ipcim) VALUES
    (1, 'SW-CORE01', '{\\rtf1\\ansi{\\fonttbl{\\f0 Calibri;}}\\f0\\fs22 Firmware 15.2\\par}', '2026-08-01 12:00:00', 'NOC-PC', '127.0.0.2'),
    (1, 'SW-CORE01', '{\\rtf1\\ansi{\\fonttbl{\\f0 Calibri;}}\\f0\\fs22 Firmware 15.4, VLAN 20\\par}', '2026-11-02 16:45:00', 'NOC-PC', '127.0.0.2');
INSERT INTO egyeb_valtozasa (id, megnevezes, adatrtf, ideje, gepnev, ipcim) VALUES
    (1, 'UPS-01', '{\\rtf1\\ansi{\\fonttbl{\\f0 Calibri;}}\\f0\\fs22 New battery pack\\par}', '2026-10-10 11:20:00', 'ADMIN-PC', '127.0.0.1');
