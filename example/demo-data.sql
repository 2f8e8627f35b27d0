-- Demo data of the example host: site 100001 "Verwaltung Nord" with two objects, two floors each, rooms,
-- desks, persons, departments, rough and detailed occupancy versions (each a Bestand and a plan version).
-- Loaded by: bash stubs/sqlserver/start.sh example/demo-data.sql (runs on every start). The file first empties
-- every table, so loading it again resets the database to the demo site. One transaction: all or nothing.
--
-- Keys: site LIEGID '100001'; object '100001-001' / '100001-002' (10 chars); floor = object + '-000' / '-001'
-- (14); room = floor + '-001'..'-003'; drawing desk (QRR_ARBEITSPLATZ) = room + '-' + n, n = 1..desks.
--
-- DRAWING LAYOUT (the example builds its drawing "Plan.dwf" this way; the desk positions below follow it):
--   Rooms (GewerkID 49) are squares of side s = sqrt(FLAECHE) metres, lower left corner (x0, y0).
--   Rooms of one floor in room key order side by side along x: the first at x0 = 0, each next one
--   1 m right of the previous one's right edge. Floors of an object in floor key order (000, 001):
--   y0 = 20 * floor index. Objects in key order (001, 002): x offset 100 * object index.
--   Desk n of k desks (GewerkID 196) of a room sits at (x0 + s * (2n - 1) / (2k), y0 + s / 2).
--   E.g. 100001-001-000-003 (36 m2, 4 desks): x 10.5 .. 16.5, y 0 .. 6; desk 1 at (11.25, 3).
--
-- Versions: detailed versions of both objects share their names, so the combined version list of the
-- site shows one Bestand and one plan entry.
SET search_path = dbo, public;
BEGIN;

-- ---------------------------------------------------------------- empty every table (the tests leave their rows)
DO $$ DECLARE t text; BEGIN
  FOR t IN SELECT table_name FROM information_schema.tables WHERE table_schema = 'dbo' AND table_type = 'BASE TABLE' LOOP
    EXECUTE 'TRUNCATE dbo.' || t || ' RESTART IDENTITY';
  END LOOP;
END $$;

-- ---------------------------------------------------------------- shared lists (kept when present)
INSERT INTO T_FM_VERSION_BEREICH (ID, NAME) VALUES (1, 'Grobbelegung'), (2, 'Detailbelegung'), (3, 'Geschossebene')
ON CONFLICT (ID) DO NOTHING;
INSERT INTO T_FM_RAUMTYP (NAME, KOPF, M2)
SELECT * FROM (VALUES ('Einzelbüro', 1, 12.00), ('Doppelbüro', 2, 18.00), ('Gruppenbüro', 4, 30.00), ('Großraumbüro', 8, 60.00)) t(n, k, m)
WHERE NOT EXISTS (SELECT 1 FROM T_FM_RAUMTYP r WHERE r.NAME = t.n);

-- ---------------------------------------------------------------- site, objects, rooms, desks
INSERT INTO T_LIEGENSCHAFT (LIEGID, Wirtschaftskoerper) VALUES ('100001', 'Verwaltung Nord');
INSERT INTO T_OBJEKT (LIEGID, OBJID, BEZ) VALUES ('100001', '001', 'Hauptgebäude'), ('100001', '002', 'Technikgebäude');
INSERT INTO fmsProject (rkv_key, NAME, classid) VALUES ('100001-001', 'Hauptgebäude', 3), ('100001-002', 'Technikgebäude', 3);

-- obj, floor, no, TUERSNR, FLAECHE, room type, RAUMNR in the detailed versions, desks, in the Bestand versions
CREATE TEMP TABLE demo_raum (obj text, fl text, nr text, tnr text, qm numeric, typ text, raumnr int, desks int, best boolean) ON COMMIT DROP;
INSERT INTO demo_raum VALUES
('001', '000', '001', 'E.001', 16.00, 'Einzelbüro', 101, 1, true),
('001', '000', '002', 'E.002', 20.25, 'Doppelbüro', 102, 2, true),
('001', '000', '003', 'E.003', 36.00, 'Gruppenbüro', 103, 4, true),
('001', '001', '001', '1.001', 20.25, 'Doppelbüro', 104, 2, true),
('001', '001', '002', '1.002', 16.00, 'Einzelbüro', 105, 1, true),
('001', '001', '003', '1.003', 25.00, 'Doppelbüro', 106, 2, false),
('002', '000', '001', 'E.001', 20.25, 'Doppelbüro', 201, 2, true),
('002', '000', '002', 'E.002', 30.25, 'Gruppenbüro', 202, 4, true),
('002', '000', '003', 'E.003', 16.00, 'Einzelbüro', 203, 1, true),
('002', '001', '001', '1.001', 12.25, 'Einzelbüro', 204, 1, true),
('002', '001', '002', '1.002', 20.25, 'Doppelbüro', 205, 2, true),
('002', '001', '003', '1.003', 25.00, 'Doppelbüro', 206, 2, false);
ALTER TABLE demo_raum ADD rkv text;
UPDATE demo_raum SET rkv = '100001-' || obj || '-' || fl || '-' || nr;

INSERT INTO QRR_RAUM (RKV_ID, TUERSNR, RAUMBUCHNUMMER, NUTZUNG, FLAECHE)
SELECT rkv, tnr, 'RB-' || obj || '-' || tnr, 'Büro', qm FROM demo_raum;
INSERT INTO QRR_ARBEITSPLATZ (RKV_ID, ZU_RAUM_ID, NUMMER, RAUMNR_DESK)
SELECT rkv || '-' || n, rkv, n::text, n::text FROM demo_raum, generate_series(1, desks) n;

-- ---------------------------------------------------------------- persons (personnel data, phone directory)
-- PNR, IDENT, FNAM, VNAM, DSTNRK, DSTNRZK, ORGBEZ, AUSDAT, BEXAUSM, PKRK, Klappe
-- 0012004 changed office (4711 -> 4712): her occupancy rows still carry the old IPA codes ("Update IPA").
-- 0012006 has left (AUSDAT in the past); 0012007 is pooled (DSTNRK of IT, working for Finanzen).
CREATE TEMP TABLE demo_pers (pnr text, ident text, fnam text, vnam text, dk text, dzk text, org text, aus text, bex numeric, pkrk text, kl text) ON COMMIT DROP;
INSERT INTO demo_pers VALUES
('0012001', 'Becker, Thomas', 'Becker', 'Thomas', '4711', '4711', 'Finanzen und Controlling', '', 100, 'A15', '2101'),
('0012002', 'Schneider, Anna', 'Schneider', 'Anna', '4711', '4711', 'Finanzen und Controlling', '', 100, 'A12', '2102'),
('0012003', 'Fischer, Jonas', 'Fischer', 'Jonas', '4711', '4711', 'Finanzen und Controlling', '', 50, 'E9', '2103'),
('0012004', 'Wagner, Laura', 'Wagner', 'Laura', '4712', '4712', 'Finanzen und Controlling', '', 100, 'E10', '2104'),
('0012005', 'Hoffmann, Felix', 'Hoffmann', 'Felix', '4712', '4712', 'Finanzen und Controlling', '', 75, 'E9', '2105'),
('0012006', 'Schulz, Monika', 'Schulz', 'Monika', '4711', '4711', 'Finanzen und Controlling', '31.03.2026', 100, 'A11', '2106'),
('0012007', 'Koch, Sabine', 'Koch', 'Sabine', '4741', '4711', 'Informationstechnik', '', 100, 'E11', '2107'),
('0012008', 'Richter, Peter', 'Richter', 'Peter', '4721', '4721', 'Personal und Organisation', '', 100, 'A14', '2201'),
('0012009', 'Klein, Julia', 'Klein', 'Julia', '4721', '4721', 'Personal und Organisation', '', 80, 'E9', '2202'),
('0012010', 'Wolf, Stefan', 'Wolf', 'Stefan', '4721', '4721', 'Personal und Organisation', '', 100, 'E8', '2203'),
('0012011', 'Neumann, Katrin', 'Neumann', 'Katrin', '4721', '4721', 'Personal und Organisation', '', 50, 'E6', '2204'),
('0012012', 'Schwarz, Martin', 'Schwarz', 'Martin', '4731', '4731', 'Hochbau und Liegenschaften', '', 100, 'A14', '3101'),
('0012013', 'Zimmermann, Eva', 'Zimmermann', 'Eva', '4731', '4731', 'Hochbau und Liegenschaften', '', 100, 'E11', '3102'),
('0012014', 'Braun, Lukas', 'Braun', 'Lukas', '4731', '4731', 'Hochbau und Liegenschaften', '', 100, 'E10', '3103'),
('0012015', 'Krüger, Heike', 'Krüger', 'Heike', '4732', '4732', 'Hochbau und Liegenschaften', '', 60, 'E9', '3104'),
('0012016', 'Hartmann, Tim', 'Hartmann', 'Tim', '4732', '4732', 'Hochbau und Liegenschaften', '', 100, 'E8', '3105'),
('0012017', 'Lange, Claudia', 'Lange', 'Claudia', '4741', '4741', 'Informationstechnik', '', 100, 'E13', '3201'),
('0012018', 'Schmitt, Daniel', 'Schmitt', 'Daniel', '4741', '4741', 'Informationstechnik', '', 100, 'E11', '3202'),
('0012019', 'Werner, Nina', 'Werner', 'Nina', '4741', '4741', 'Informationstechnik', '', 50, 'E10', '3203'),
('0012020', 'Krause, Jan', 'Krause', 'Jan', '4741', '4741', 'Informationstechnik', '', 100, 'E9', '3204');

INSERT INTO T_FMS_PERSON (PNR, DVERNR, IDENT, FNAM, VNAM, knam, DSTNRK, DSTNRZK, ORGBEZ, AUSDAT, PersType, BEXAUSM, PKRK, MandantId)
SELECT pnr, '1', ident, fnam, vnam, upper(left(vnam, 1) || left(fnam, 2)), dk, dzk, org, aus, 10, bex, pkrk, 1 FROM demo_pers;
INSERT INTO T_FMS_PERSON_EXTENDED (pnr, beschaeftigungsart)
SELECT pnr, CASE WHEN bex < 100 THEN 'Teilzeit' ELSE 'Vollzeit' END FROM demo_pers;
INSERT INTO T_telvz_vwMitarbeiterErw (Id, HauptNrBez, Klappe, handy, email)
SELECT pnr::int, '0421 361-', kl, NULL,
       lower(translate(vnam || '.' || replace(fnam, 'ü', 'ue'), 'äöß', 'aos')) || '@verwaltung-nord.example' FROM demo_pers;

-- ---------------------------------------------------------------- departments (per object)
INSERT INTO T_FM_ABTEILUNG (NAME, NAME_KURZ, NAME_LANG, KOPF, Direktion, RKV_ID, FILTER_DSTNRK, FILTER_DSTNRZK, CRUID, CRDAT, CHUID, CHDAT) VALUES
('Finanzen', 'FI', 'Finanzen und<BR>Controlling', 7, 'Zentrale Dienste', '100001-001', '''4711'',''4712''', '''4711'',''4712''', 1, localtimestamp, 1, localtimestamp),
('Personal', 'PE', 'Personal und Organisation', 4, 'Zentrale Dienste', '100001-001', '''4721''', '''4721''', 1, localtimestamp, 1, localtimestamp),
('Bauwesen', 'BW', 'Hochbau und Liegenschaften', 5, 'Technik', '100001-002', '''4731'',''4732''', '''4731'',''4732''', 1, localtimestamp, 1, localtimestamp),
('IT', 'IT', 'Informationstechnik', 4, 'Technik', '100001-002', '''4741''', '''4741''', 1, localtimestamp, 1, localtimestamp);

-- ---------------------------------------------------------------- versions
-- BER_ID 1 rough (site), 2 detailed (per object), 3 floor level (site)
INSERT INTO T_FM_VERSION (NAME, VERSION, BER_ID, RKV_ID, BESTAND, CRUID, CRDAT, CHUID, CHDAT)
SELECT n, 0, b, r, best, 1, localtimestamp, 1, localtimestamp FROM (VALUES
('Grobbelegung 2026', 1, '100001', true), ('Grobplanung 2027', 1, '100001', false),
('Ist-Belegung 2026', 2, '100001-001', true), ('Umzugsplanung 2027', 2, '100001-001', false),
('Ist-Belegung 2026', 2, '100001-002', true), ('Umzugsplanung 2027', 2, '100001-002', false),
('Geschossbelegung 2026', 3, '100001', true)) v(n, b, r, best);
UPDATE T_FM_VERSION SET VERSION = ID WHERE RKV_ID LIKE '100001%';

-- ---------------------------------------------------------------- detailed occupancy
-- rooms of each detailed version: the Bestand versions lack the rooms ...-001-003 (106, 206)
INSERT INTO T_FM_BELEGPERS_RAUM (VERSION_ID, RAUMNR, RAUMTYP, RKV_ID, CRUID, CRDAT, CHUID, CHDAT)
SELECT v.ID, r.raumnr, (SELECT min(t.ID) FROM T_FM_RAUMTYP t WHERE t.NAME = r.typ), r.rkv, 1, localtimestamp, 1, localtimestamp
FROM demo_raum r JOIN T_FM_VERSION v ON v.BER_ID = 2 AND v.RKV_ID = '100001-' || r.obj AND (r.best OR NOT v.BESTAND);

-- obj, version (B Bestand, P plan, * both), PNR ('0000000' = new empty desk), department, RAUMNR (0 = no room),
-- DESK, APFREI, UABTEILUNG, FUNKTION, BEMERKUNG
CREATE TEMP TABLE demo_beleg (obj text, v text, pnr text, abt text, raumnr int, desk int, frei boolean, uabt text, funk text, bem text) ON COMMIT DROP;
INSERT INTO demo_beleg VALUES
('001', '*', '0012001', 'FI', 101, 1, false, 'Controlling', 'Abteilungsleitung', NULL),
('001', 'B', '0012006', 'FI', 102, 1, false, 'Haushalt', 'Sachbearbeitung', NULL),
('001', 'P', '0012006', 'FI', 102, 1, true, 'Haushalt', NULL, NULL),
('001', '*', '0012007', 'FI', 102, 2, false, 'Haushalt', 'Sachbearbeitung', 'Poolkraft aus der IT'),
('001', '*', '0012002', 'FI', 103, 1, false, 'Haushalt', 'Teamleitung', NULL),
('001', '*', '0012003', 'FI', 103, 2, false, 'Haushalt', 'Sachbearbeitung', 'Teilzeit vormittags'),
('001', '*', '0012004', 'FI', 103, 3, false, 'Controlling', 'Referentin', NULL),
('001', 'B', '0000000', 'FI', 103, 4, true, 'Controlling', NULL, NULL),
('001', 'P', '0012005', 'FI', 103, 4, false, 'Controlling', 'Sachbearbeitung', NULL),
('001', 'B', '0012005', 'FI', 0, 0, false, 'Controlling', 'Sachbearbeitung', NULL),
('001', '*', '0012008', 'PE', 104, 1, false, 'Personalservice', 'Abteilungsleitung', NULL),
('001', '*', '0012009', 'PE', 104, 2, false, 'Personalservice', 'Sachbearbeitung', NULL),
('001', '*', '0012010', 'PE', 105, 1, false, 'Organisation', 'Referent', NULL),
('001', 'B', '0012011', 'PE', 0, 0, false, 'Organisation', 'Sachbearbeitung', 'noch ohne Arbeitsplatz'),
('001', 'P', '0012011', 'PE', 106, 1, false, 'Organisation', 'Sachbearbeitung', NULL),
('001', 'P', '0000000', 'PE', 106, 2, true, 'Organisation', NULL, NULL),
('002', '*', '0012017', 'IT', 201, 1, false, 'Betrieb', 'Abteilungsleitung', NULL),
('002', '*', '0012018', 'IT', 201, 2, false, 'Betrieb', 'Systemadministration', NULL),
('002', '*', '0012013', 'BW', 202, 1, false, 'Hochbau', 'Projektleitung', NULL),
('002', '*', '0012014', 'BW', 202, 2, false, 'Hochbau', 'Bauingenieur', NULL),
('002', '*', '0012015', 'BW', 202, 3, false, 'Liegenschaften', 'Sachbearbeitung', NULL),
('002', 'B', '0012016', 'BW', 202, 4, false, 'Liegenschaften', 'Sachbearbeitung', NULL),
('002', 'P', '0000000', 'BW', 202, 4, true, 'Liegenschaften', NULL, NULL),
('002', '*', '0012012', 'BW', 203, 1, false, 'Hochbau', 'Abteilungsleitung', NULL),
('002', 'B', '0012019', 'IT', 204, 1, false, 'Anwendungen', 'Entwicklung', NULL),
('002', 'P', '0012016', 'BW', 204, 1, false, 'Liegenschaften', 'Sachbearbeitung', NULL),
('002', 'B', '0012020', 'IT', 205, 1, false, 'Anwendungen', 'Entwicklung', NULL),
('002', 'B', '0000000', 'IT', 205, 2, true, 'Anwendungen', NULL, NULL),
('002', 'P', '0012019', 'IT', 205, 1, false, 'Anwendungen', 'Entwicklung', NULL),
('002', 'P', '0012020', 'IT', 205, 2, false, 'Anwendungen', 'Entwicklung', NULL),
('002', 'P', '0000000', 'IT', 206, 1, true, 'Anwendungen', NULL, NULL),
('002', 'P', '0000000', 'IT', 206, 2, true, 'Anwendungen', NULL, NULL);

-- persons as the personnel data gives them (IDENT with ';' as "Update IPA" writes it); an empty desk as
-- APCreateEmptyDesks makes it
INSERT INTO T_FM_BELEGPERS (VERSION_ID, ABT_ID, PNR, DVERNR, IDENT, FNAM, VNAM, APFREI, UABTEILUNG, FUNKTION, BEMERKUNG, RAUMNR, DESK,
                            IPA_PNR, IPA_DVERNR, IPA_DSTNRK, IPA_DSTNRZK, RKV_ID, RKV_LEN, CRUID, CRDAT, CHUID, CHDAT)
SELECT v.ID, a.ID, b.pnr, '1', coalesce(replace(p.IDENT, ',', ';'), 'Neuer Arbeitsplatz'), coalesce(p.FNAM, 'Neuer'), coalesce(p.VNAM, 'Arbeitsplatz'),
       b.frei, b.uabt, b.funk, b.bem, b.raumnr, b.desk, p.PNR, p.DVERNR, p.DSTNRK, p.DSTNRZK, v.RKV_ID, 10, 1, localtimestamp, 1, localtimestamp
FROM demo_beleg b
JOIN T_FM_VERSION v ON v.BER_ID = 2 AND v.RKV_ID = '100001-' || b.obj AND (b.v = '*' OR v.BESTAND = (b.v = 'B'))
JOIN T_FM_ABTEILUNG a ON a.RKV_ID = v.RKV_ID AND a.NAME_KURZ = b.abt
LEFT JOIN T_FMS_PERSON p ON p.PNR = b.pnr AND p.DVERNR = '1'
ORDER BY v.ID, b.raumnr, b.desk;
UPDATE T_FM_BELEGPERS SET IPA_DSTNRK = '4711', IPA_DSTNRZK = '4711' WHERE PNR = '0012004' AND RKV_ID LIKE '100001%';

-- drawing desks linked to the occupied desks of the Bestand versions (plan versions: link them in the room list)
INSERT INTO T_FM_BELEGPERS_AP (VersionID, raumnummer, tischnummer, ap_rkv_id, tuersnr, rkv_id, CRUID, CRDAT, CHUID, CHDAT)
SELECT DISTINCT p.VERSION_ID, p.RAUMNR::text, p.DESK::text, q.RKV_ID, r.TUERSNR, q.ZU_RAUM_ID, 1, localtimestamp, 1, localtimestamp
FROM T_FM_BELEGPERS p JOIN T_FM_VERSION v ON v.ID = p.VERSION_ID AND v.BESTAND
JOIN T_FM_BELEGPERS_RAUM br ON br.VERSION_ID = p.VERSION_ID AND br.RAUMNR = p.RAUMNR
JOIN QRR_ARBEITSPLATZ q ON q.ZU_RAUM_ID = br.RKV_ID AND q.NUMMER = p.DESK::text
JOIN QRR_RAUM r ON r.RKV_ID = q.ZU_RAUM_ID
WHERE p.RKV_ID LIKE '100001%' AND p.RAUMNR > 0;

-- phone extensions at the desks of the Bestand versions
INSERT INTO T_FM_BELEG_APKLAPPEN_ZUWEISUNG (Klappe, RKV_ID)
SELECT t.Klappe, ap.ap_rkv_id FROM T_FM_BELEGPERS p
JOIN T_FM_BELEGPERS_AP ap ON ap.VersionID = p.VERSION_ID AND ap.raumnummer = p.RAUMNR::text AND ap.tischnummer = p.DESK::text
JOIN T_telvz_vwMitarbeiterErw t ON t.Id = p.PNR::int
WHERE p.RKV_ID LIKE '100001%' AND NOT p.APFREI;

-- desk symbols in "Plan.dwf": the ground floor of object 001 in its Bestand version (layout above); pins, in room 103
-- the palette symbol "Schreibtisch" of the example's drawing view
INSERT INTO T_FM_BELEGPERS_AP_POSITION (versionid, RAUMNUMMER, TISCHNUMMER, X, Y, Z_REL, ROTATION, SCALE, TEXTSCALE, SYMBOL_NAME, RKVIDRAUM, FILENAME, CRUID, CRDAT, CHUID, CHDAT)
SELECT v.ID, d.r, d.t, d.x, d.y, 0, 0, 1, 1, CASE WHEN d.r = '103' THEN 'Schreibtisch' END, d.rkv, 'Plan.dwf', 1, localtimestamp, 1, localtimestamp
FROM (VALUES ('101', '1', 2.0, 2.0, '100001-001-000-001'),
             ('102', '1', 6.125, 2.25, '100001-001-000-002'), ('102', '2', 8.375, 2.25, '100001-001-000-002'),
             ('103', '1', 11.25, 3.0, '100001-001-000-003'), ('103', '2', 12.75, 3.0, '100001-001-000-003'),
             ('103', '3', 14.25, 3.0, '100001-001-000-003'), ('103', '4', 15.75, 3.0, '100001-001-000-003')) d(r, t, x, y, rkv)
JOIN T_FM_VERSION v ON v.BER_ID = 2 AND v.RKV_ID = '100001-001' AND v.BESTAND;

-- ---------------------------------------------------------------- rough occupancy (rooms per department)
-- obj, floor-room, department, in Bestand (B) / plan (P) / both (*), vermietet
INSERT INTO T_FM_BELEGFLAECHE (BELEG_ID, BER_ID, VERS_ID, RKV_ID, vermietet, CRUID, CRDAT, CHUID, CHDAT)
SELECT a.ID, 1, v.ID, '100001-' || g.obj || '-' || g.raum, g.verm, 1, localtimestamp, 1, localtimestamp
FROM (VALUES ('001', '000-001', 'FI', '*', false), ('001', '000-002', 'FI', '*', false), ('001', '000-003', 'FI', '*', false),
             ('001', '001-001', 'PE', '*', false), ('001', '001-002', 'PE', '*', false), ('001', '001-003', 'PE', 'P', false),
             ('002', '000-001', 'IT', '*', false), ('002', '000-002', 'BW', '*', false), ('002', '000-003', 'BW', '*', false),
             ('002', '001-001', 'IT', 'B', false), ('002', '001-001', 'BW', 'P', false), ('002', '001-002', 'IT', '*', false),
             ('002', '001-003', 'BW', 'B', true), ('002', '001-003', 'IT', 'P', false)) g(obj, raum, abt, vk, verm)
JOIN T_FM_ABTEILUNG a ON a.RKV_ID = '100001-' || g.obj AND a.NAME_KURZ = g.abt
JOIN T_FM_VERSION v ON v.BER_ID = 1 AND v.RKV_ID = '100001' AND (g.vk = '*' OR v.BESTAND = (g.vk = 'B'));

-- floor-level occupancy (BER_ID 3): the rooms each department may use at most ("Max. Fläche" in the info panel)
INSERT INTO T_FM_BELEGFLAECHE (BELEG_ID, BER_ID, VERS_ID, RKV_ID, vermietet, CRUID, CRDAT, CHUID, CHDAT)
SELECT a.ID, 3, v.ID, q.RKV_ID, false, 1, localtimestamp, 1, localtimestamp
FROM QRR_RAUM q JOIN T_FM_ABTEILUNG a ON a.RKV_ID = left(q.RKV_ID, 10)
 AND a.NAME_KURZ = CASE substr(q.RKV_ID, 8, 7) WHEN '001-000' THEN 'FI' WHEN '001-001' THEN 'PE' WHEN '002-000' THEN 'BW' ELSE 'IT' END
JOIN T_FM_VERSION v ON v.BER_ID = 3 AND v.RKV_ID = '100001'
WHERE q.RKV_ID LIKE '100001-%';

COMMIT;
