-- Application database DATI/zenvozo.db: climate sample and glazing tables.
-- SAMPLE DATA: four provinces with three communes each; reference values where known,
-- plausible ones elsewhere. The keyed file is made from this text by tools/CreaDati.
-- Columns read by position keep their order.

CREATE TABLE prov (ID INTEGER, sigla TEXT, prov TEXT, reg TEXT, alt DOUBLE, quota DOUBLE,
    delta DOUBLE, GG DOUBLE, latGr INTEGER, latPr INTEGER, longGr INTEGER, longPr INTEGER,
    Tprog DOUBLE, irradianza DOUBLE, vento DOUBLE, ZR TEXT, Tmax DOUBLE, DeltaT DOUBLE);
CREATE TABLE comuni (ID INTEGER, sigla TEXT, comune TEXT, gg DOUBLE, alt DOUBLE,
    latGr INTEGER, latPr INTEGER, longGr INTEGER, longPr INTEGER, Istat TEXT);
-- Monthly mean temperature (°C) and vapour pressure (Pa), months 1 to 12.
CREATE TABLE temper (ID INTEGER, m1, m2, m3, m4, m5, m6, m7, m8, m9, m10, m11, m12);
CREATE TABLE pressioni (ID INTEGER, m1, m2, m3, m4, m5, m6, m7, m8, m9, m10, m11, m12);
-- Daily temperature swing (°C).
CREATE TABLE deltaT (ID INTEGER, sigla TEXT, m1, m2, m3, m4, m5, m6, m7, m8, m9, m10, m11, m12);
-- Daily irradiation (MJ/m²): orient 0 horizontal beam, 1 to 5 vertical S, SE, E, NE, N,
-- 6 horizontal diffuse.
CREATE TABLE IrrMese (ID INTEGER, orient INTEGER, m1, m2, m3, m4, m5, m6, m7, m8, m9, m10, m11, m12);

INSERT INTO prov VALUES (1, 'MI', 'MILANO', 'LOMBARDIA', 122, 122, 178, 2404, 45, 28, 9, 11, -5, 274, 1.5, 'A', 32, 12);
INSERT INTO prov VALUES (2, 'RM', 'ROMA', 'LAZIO', 20, 20, 200, 1415, 41, 54, 12, 29, 0, 300, 3.0, 'A', 32, 11);
INSERT INTO prov VALUES (3, 'PA', 'PALERMO', 'SICILIA', 14, 14, 200, 751, 38, 7, 13, 22, 5, 313, 3.8, 'B', 33, 8);
INSERT INTO prov VALUES (4, 'TO', 'TORINO', 'PIEMONTE', 239, 239, 178, 2617, 45, 4, 7, 41, -8, 270, 1.4, 'A', 31, 12);
INSERT INTO comuni VALUES (1, 'MI', 'Milano', 2404, 122, 45, 28, 9, 11, '015146');
INSERT INTO comuni VALUES (2, 'MI', 'Legnano', 2546, 199, 45, 36, 8, 55, '015118');
INSERT INTO comuni VALUES (3, 'MI', 'Abbiategrasso', 2458, 120, 45, 24, 8, 55, '015002');
INSERT INTO comuni VALUES (4, 'RM', 'Roma', 1415, 20, 41, 54, 12, 29, '058091');
INSERT INTO comuni VALUES (5, 'RM', 'Tivoli', 1784, 225, 41, 58, 12, 48, '058104');
INSERT INTO comuni VALUES (6, 'RM', 'Frascati', 1920, 322, 41, 48, 12, 41, '058039');
INSERT INTO comuni VALUES (7, 'PA', 'Palermo', 751, 14, 38, 7, 13, 22, '082053');
INSERT INTO comuni VALUES (8, 'PA', 'Monreale', 1150, 310, 38, 5, 13, 17, '082049');
INSERT INTO comuni VALUES (9, 'PA', 'Bagheria', 805, 80, 38, 5, 13, 30, '082006');
INSERT INTO comuni VALUES (10, 'TO', 'Torino', 2617, 239, 45, 4, 7, 41, '001272');
INSERT INTO comuni VALUES (11, 'TO', 'Pinerolo', 2813, 376, 44, 53, 7, 21, '001190');
INSERT INTO comuni VALUES (12, 'TO', 'Chieri', 2805, 305, 45, 1, 7, 49, '001078');
INSERT INTO temper VALUES (1, 1.7, 4.2, 9.2, 14.0, 17.9, 22.5, 25.1, 24.1, 20.4, 14.0, 7.9, 3.1);
INSERT INTO temper VALUES (2, 7.6, 8.7, 11.1, 14.3, 18.3, 22.6, 25.4, 25.0, 21.9, 17.2, 12.3, 9.0);
INSERT INTO temper VALUES (3, 11.9, 12.3, 14.0, 16.5, 20.1, 23.9, 26.5, 26.8, 24.3, 20.5, 16.6, 13.3);
INSERT INTO temper VALUES (4, 0.4, 3.2, 8.2, 12.5, 16.5, 20.6, 23.2, 22.4, 18.8, 12.5, 6.4, 1.7);
INSERT INTO pressioni VALUES (1, 570, 600, 740, 1010, 1330, 1720, 1950, 1930, 1660, 1230, 880, 650);
INSERT INTO pressioni VALUES (2, 800, 810, 900, 1120, 1450, 1800, 2050, 2080, 1830, 1440, 1080, 870);
INSERT INTO pressioni VALUES (3, 1050, 1040, 1130, 1310, 1620, 2030, 2360, 2450, 2180, 1780, 1370, 1150);
INSERT INTO pressioni VALUES (4, 520, 560, 720, 970, 1290, 1660, 1890, 1880, 1600, 1170, 800, 580);
INSERT INTO deltaT VALUES (1, 'MI', 6, 7, 9, 10, 10, 11, 11, 11, 10, 8, 6, 5);
INSERT INTO deltaT VALUES (2, 'RM', 8, 8, 9, 10, 10, 11, 11, 11, 10, 9, 8, 7);
INSERT INTO deltaT VALUES (3, 'PA', 6, 6, 7, 8, 8, 9, 9, 9, 8, 7, 6, 6);
INSERT INTO deltaT VALUES (4, 'TO', 7, 8, 9, 10, 10, 11, 11, 11, 10, 8, 7, 6);
INSERT INTO IrrMese VALUES (1, 0, 1.48, 3.1, 6.5, 9.05, 12.08, 13.73, 16.05, 11.72, 8.56, 4.54, 1.89, 1.36);
INSERT INTO IrrMese VALUES (1, 1, 5.99, 8.39, 11.08, 10.26, 9.94, 9.61, 10.64, 10.67, 11.24, 9.82, 6.56, 5.87);
INSERT INTO IrrMese VALUES (1, 2, 4.81, 7.11, 10.51, 11.35, 12.17, 12.27, 13.72, 12.55, 11.52, 8.63, 5.34, 4.61);
INSERT INTO IrrMese VALUES (1, 3, 2.98, 4.96, 8.44, 10.73, 13.08, 14.12, 15.52, 12.62, 9.9, 6.31, 3.44, 2.68);
INSERT INTO IrrMese VALUES (1, 4, 1.7, 2.88, 5.3, 7.8, 10.54, 11.95, 12.66, 9.49, 6.44, 3.65, 1.94, 1.43);
INSERT INTO IrrMese VALUES (1, 5, 1.6, 2.41, 3.71, 5.24, 7.63, 9.16, 9.14, 6.35, 4.05, 2.77, 1.75, 1.36);
INSERT INTO IrrMese VALUES (1, 6, 2.42, 3.5, 5.1, 6.55, 7.72, 8.07, 7.55, 6.88, 5.24, 3.86, 2.61, 2.04);
INSERT INTO IrrMese VALUES (2, 0, 4.12, 6.09, 8.88, 11.78, 14.88, 16.75, 18.27, 15.3, 11.14, 7.32, 4.59, 3.45);
INSERT INTO IrrMese VALUES (2, 1, 12.79, 13.49, 13.33, 11.66, 10.51, 9.95, 10.71, 11.86, 13.17, 13.64, 12.63, 11.75);
INSERT INTO IrrMese VALUES (2, 2, 10.08, 11.44, 12.85, 13.28, 13.48, 13.45, 14.5, 14.56, 13.79, 12.12, 10.19, 9.16);
INSERT INTO IrrMese VALUES (2, 3, 5.93, 7.89, 10.52, 12.81, 14.85, 15.92, 16.8, 14.99, 12.14, 8.98, 6.36, 5.19);
INSERT INTO IrrMese VALUES (2, 4, 2.76, 4.2, 6.56, 9.28, 11.96, 13.49, 13.8, 11.2, 7.96, 5.06, 3.11, 2.38);
INSERT INTO IrrMese VALUES (2, 5, 2.44, 3.25, 4.44, 5.99, 8.35, 10.0, 9.74, 7.11, 4.93, 3.66, 2.62, 2.17);
INSERT INTO IrrMese VALUES (2, 6, 3.38, 4.41, 5.92, 7.22, 8.01, 8.25, 7.83, 7.2, 6.26, 4.88, 3.61, 3.05);
INSERT INTO IrrMese VALUES (3, 0, 5.16, 7.2, 10.04, 13.12, 16.28, 18.08, 19.44, 16.73, 12.47, 8.62, 5.68, 4.42);
INSERT INTO IrrMese VALUES (3, 1, 13.82, 14.15, 13.51, 11.58, 10.12, 9.37, 9.91, 11.44, 13.18, 14.33, 13.71, 12.92);
INSERT INTO IrrMese VALUES (3, 2, 11.03, 12.19, 13.3, 13.65, 13.64, 13.44, 14.25, 14.69, 14.19, 12.96, 11.22, 10.19);
INSERT INTO IrrMese VALUES (3, 3, 6.76, 8.7, 11.18, 13.51, 15.46, 16.38, 17.04, 15.56, 12.83, 9.89, 7.3, 6.04);
INSERT INTO IrrMese VALUES (3, 4, 3.21, 4.72, 7.07, 9.88, 12.57, 14.03, 14.16, 11.76, 8.52, 5.67, 3.67, 2.84);
INSERT INTO IrrMese VALUES (3, 5, 2.76, 3.6, 4.7, 6.24, 8.6, 10.2, 9.78, 7.29, 5.17, 4.03, 3.04, 2.53);
INSERT INTO IrrMese VALUES (3, 6, 3.74, 4.8, 6.16, 7.38, 8.02, 8.12, 7.56, 7.17, 6.43, 5.28, 4.12, 3.48);
INSERT INTO IrrMese VALUES (4, 0, 2.34, 4.11, 7.02, 9.72, 12.28, 14.08, 16.15, 12.61, 8.93, 5.17, 2.63, 1.94);
INSERT INTO IrrMese VALUES (4, 1, 8.76, 10.49, 11.6, 10.6, 9.83, 9.56, 10.41, 11.02, 11.63, 10.96, 8.61, 8.02);
INSERT INTO IrrMese VALUES (4, 2, 6.93, 8.83, 11.01, 11.79, 12.12, 12.32, 13.53, 13.07, 11.94, 9.64, 6.95, 6.28);
INSERT INTO IrrMese VALUES (4, 3, 4.11, 6.04, 8.82, 11.15, 13.06, 14.23, 15.36, 13.17, 10.29, 7.05, 4.36, 3.59);
INSERT INTO IrrMese VALUES (4, 4, 2.12, 3.32, 5.46, 8.03, 10.5, 12.03, 12.51, 9.83, 6.71, 4.05, 2.31, 1.83);
INSERT INTO IrrMese VALUES (4, 5, 1.95, 2.69, 3.75, 5.29, 7.54, 9.15, 8.97, 6.45, 4.23, 3.06, 2.04, 1.73);
INSERT INTO IrrMese VALUES (4, 6, 2.86, 3.79, 5.08, 6.48, 7.52, 7.92, 7.25, 6.79, 5.47, 4.23, 2.97, 2.56);

-- Hourly profile of the daily swing, hours 1 to 24, one column a month (peak at 15).
CREATE TABLE ph (ora INTEGER, m1, m2, m3, m4, m5, m6, m7, m8, m9, m10, m11, m12);
WITH RECURSIVE h(ora) AS (SELECT 1 UNION ALL SELECT ora + 1 FROM h WHERE ora < 24)
INSERT INTO ph SELECT ora,
    0.41 * c, 0.42 * c, 0.43 * c, 0.44 * c, 0.45 * c, 0.46 * c,
    0.47 * c, 0.48 * c, 0.49 * c, 0.50 * c, 0.51 * c, 0.52 * c
FROM (SELECT ora, cos(2 * pi() * (ora - 15) / 24) AS c FROM h);

-- Solar declination of the mean day of each month (rad), as in ClsClima.
CREATE TEMP TABLE decl (mese INTEGER, d DOUBLE);
INSERT INTO decl VALUES (1, -0.3647738136668149), (2, -0.22008601867648495),
    (3, -0.03560471674068432), (4, 0.16545721308906244), (5, 0.32585297134734137),
    (6, 0.40212385965949354), (7, 0.3726277953007894), (8, 0.2441715623540067),
    (9, 0.0582939970166106), (10, -0.1434660645139339), (11, -0.31485739705977706),
    (12, -0.3986332011555049);

-- Sunset hour angle (degrees) by latitude and month.
CREATE TABLE omegaS (lat INTEGER, m1, m2, m3, m4, m5, m6, m7, m8, m9, m10, m11, m12);
CREATE TEMP TABLE ws AS
    WITH RECURSIVE l(lat) AS (SELECT 36 UNION ALL SELECT lat + 1 FROM l WHERE lat < 47)
    SELECT lat, mese, degrees(acos(-tan(radians(lat)) * tan(d))) AS w FROM l, decl;
INSERT INTO omegaS SELECT lat,
    sum(w * (mese = 1)), sum(w * (mese = 2)), sum(w * (mese = 3)), sum(w * (mese = 4)),
    sum(w * (mese = 5)), sum(w * (mese = 6)), sum(w * (mese = 7)), sum(w * (mese = 8)),
    sum(w * (mese = 9)), sum(w * (mese = 10)), sum(w * (mese = 11)), sum(w * (mese = 12))
FROM ws WHERE lat >= 37 GROUP BY lat;

-- Clear-sky hourly irradiance (W/m²) of a July day, by latitude and hour 0 to 24:
-- o0 horizontal, o1 to o8 vertical S, SE, E, NE, N, NO, O, SO.
CREATE TABLE IrrOra (latit INTEGER, ora INTEGER, o0, o1, o2, o3, o4, o5, o6, o7, o8);
CREATE TEMP TABLE sole AS
    WITH RECURSIVE h(ora) AS (SELECT 0 UNION ALL SELECT ora + 1 FROM h WHERE ora < 24),
    l(latit) AS (SELECT 38 UNION ALL SELECT latit + 2 FROM l WHERE latit < 46),
    p AS (SELECT latit, ora, radians(latit) AS phi, 0.3726277953007894 AS d,
                 radians(15 * (ora - 12)) AS w FROM l, h),
    s AS (SELECT *, sin(phi) * sin(d) + cos(phi) * cos(d) * cos(w) AS sh FROM p)
    SELECT latit, ora, max(sh, 0) AS sh, sqrt(max(1 - sh * sh, 0)) AS ch,
           atan2(cos(d) * sin(w), sin(phi) * sh - sin(d)) AS az,
           CASE WHEN sh > 0 THEN 900 * exp(-0.25 / sh) ELSE 0 END AS bn,
           CASE WHEN sh > 0 THEN 110 * sqrt(sh) ELSE 0 END AS dh FROM s;
CREATE TEMP TABLE orienti (o INTEGER, g DOUBLE);
INSERT INTO orienti VALUES (1, 0), (2, -45), (3, -90), (4, -135), (5, 180), (6, 135), (7, 90), (8, 45);
CREATE TEMP TABLE irrv AS
    SELECT latit, ora, o, bn * sh + dh AS oriz,
           bn * max(ch * cos(az - radians(g)), 0) + dh / 2 + 0.1 * (bn * sh + dh) AS v
    FROM sole, orienti;
INSERT INTO IrrOra SELECT latit, ora, max(oriz),
    sum(v * (o = 1)), sum(v * (o = 2)), sum(v * (o = 3)), sum(v * (o = 4)),
    sum(v * (o = 5)), sum(v * (o = 6)), sum(v * (o = 7)), sum(v * (o = 8))
FROM irrv GROUP BY latit, ora ORDER BY ora, latit;

-- Shading factors of the horizon (Fhor, angolo 0 to 4), overhang (Fov) and fins (Ffin,
-- angolo 0 to 3) by latitude and month, orientations 1 to 8; angolo 0 is no obstruction.
CREATE TABLE Fhor (ID INTEGER PRIMARY KEY, lat INTEGER, mese INTEGER, angolo INTEGER,
    o1, o2, o3, o4, o5, o6, o7, o8);
CREATE TABLE Fov (ID INTEGER PRIMARY KEY, lat INTEGER, mese INTEGER, angolo INTEGER,
    o1, o2, o3, o4, o5, o6, o7, o8);
CREATE TABLE Ffin (ID INTEGER PRIMARY KEY, lat INTEGER, mese INTEGER, angolo INTEGER,
    o1, o2, o3, o4, o5, o6, o7, o8);
CREATE TEMP TABLE ombra AS
    WITH RECURSIVE l(lat) AS (SELECT 36 UNION ALL SELECT lat + 2 FROM l WHERE lat < 46),
    a(angolo) AS (SELECT 0 UNION ALL SELECT angolo + 1 FROM a WHERE angolo < 4)
    SELECT lat, mese, angolo, o, g,
           0.5 + 0.5 * cos(2 * pi() * (mese - 1) / 12) AS inv, (lat - 36) / 100.0 AS dl
    FROM l, decl, a, orienti;
INSERT INTO Fhor (lat, mese, angolo, o1, o2, o3, o4, o5, o6, o7, o8)
    SELECT lat, mese, angolo,
        sum(f * (o = 1)), sum(f * (o = 2)), sum(f * (o = 3)), sum(f * (o = 4)),
        sum(f * (o = 5)), sum(f * (o = 6)), sum(f * (o = 7)), sum(f * (o = 8))
    FROM (SELECT *, max(1 - angolo * (0.08 + 0.1 * inv + dl) * (1 + cos(radians(g))) / 2, 0.2) AS f FROM ombra)
    GROUP BY lat, mese, angolo ORDER BY lat, mese, angolo;
INSERT INTO Fov (lat, mese, angolo, o1, o2, o3, o4, o5, o6, o7, o8)
    SELECT lat, mese, angolo,
        sum(f * (o = 1)), sum(f * (o = 2)), sum(f * (o = 3)), sum(f * (o = 4)),
        sum(f * (o = 5)), sum(f * (o = 6)), sum(f * (o = 7)), sum(f * (o = 8))
    FROM (SELECT *, 1 - angolo * (0.2 - 0.1 * inv) * (1.2 + cos(radians(g))) / 2.2 AS f FROM ombra WHERE angolo < 4)
    GROUP BY lat, mese, angolo ORDER BY lat, mese, angolo;
INSERT INTO Ffin (lat, mese, angolo, o1, o2, o3, o4, o5, o6, o7, o8)
    SELECT lat, mese, angolo,
        sum(f * (o = 1)), sum(f * (o = 2)), sum(f * (o = 3)), sum(f * (o = 4)),
        sum(f * (o = 5)), sum(f * (o = 6)), sum(f * (o = 7)), sum(f * (o = 8))
    FROM (SELECT *, 1 - angolo * (0.1 + 0.05 * abs(sin(radians(g)))) AS f FROM ombra WHERE angolo < 4)
    GROUP BY lat, mese, angolo ORDER BY lat, mese, angolo;

-- Shading factors of the diffuse radiation: tipo 0 horizon, 1 overhang, 2 fins.
CREATE TABLE Fdiff (ID INTEGER PRIMARY KEY, tipo INTEGER, angolo INTEGER, F DOUBLE);
INSERT INTO Fdiff (tipo, angolo, F) VALUES (0, 0, 1), (0, 1, 0.97), (0, 2, 0.9), (0, 3, 0.8),
    (0, 4, 0.7), (1, 0, 1), (1, 1, 0.85), (1, 2, 0.75), (1, 3, 0.65),
    (2, 0, 1), (2, 1, 0.95), (2, 2, 0.9), (2, 3, 0.85);

-- Correction of the glazing's solar gain for the angle of incidence, by number of panes,
-- month and orientation 0 to 8.
CREATE TABLE Fw (ID INTEGER PRIMARY KEY, vetri INTEGER, mese INTEGER, o0, o1, o2, o3, o4, o5, o6, o7, o8);
WITH RECURSIVE v(vetri) AS (SELECT 1 UNION ALL SELECT vetri + 1 FROM v WHERE vetri < 3)
INSERT INTO Fw (vetri, mese, o0, o1, o2, o3, o4, o5, o6, o7, o8)
    SELECT vetri, mese, b - 0.03, b - 0.04 * e, b - 0.03 * e, b - 0.02, b - 0.01, b,
           b - 0.01, b - 0.02, b - 0.03 * e
    FROM (SELECT vetri, mese, 0.92 - 0.02 * vetri AS b,
                 0.5 - 0.5 * cos(2 * pi() * (mese - 1) / 12) AS e FROM v, decl)
    ORDER BY vetri, mese;

-- Glazing U (W/m²K) for gas 0 air, 1 argon, 2 krypton, and g, by panes, emissivity index
-- (0 uncoated, 1 to 4 = 0.2, 0.15, 0.1, 0.05) and gap index (0 to 3 = 6, 8, 12, 16 mm).
CREATE TABLE Ug (ID INTEGER PRIMARY KEY, nrVetri INTEGER, emiss INTEGER, spess INTEGER,
    U0 DOUBLE, U1 DOUBLE, U2 DOUBLE, G DOUBLE);
INSERT INTO Ug (nrVetri, emiss, spess, U0, U1, U2, G) VALUES
    (1, 0, 0, 5.7, 5.7, 5.7, 0.85), (1, 0, 1, 5.7, 5.7, 5.7, 0.85),
    (1, 0, 2, 5.7, 5.7, 5.7, 0.85), (1, 0, 3, 5.7, 5.7, 5.7, 0.85),
    (2, 0, 0, 3.3, 3.0, 2.8, 0.75), (2, 0, 1, 3.1, 2.9, 2.7, 0.75),
    (2, 0, 2, 2.8, 2.7, 2.6, 0.75), (2, 0, 3, 2.7, 2.6, 2.6, 0.75),
    (2, 1, 0, 2.7, 2.3, 1.9, 0.67), (2, 1, 1, 2.4, 2.1, 1.7, 0.67),
    (2, 1, 2, 2.0, 1.8, 1.6, 0.67), (2, 1, 3, 1.8, 1.6, 1.6, 0.67),
    (2, 2, 0, 2.6, 2.3, 1.8, 0.63), (2, 2, 1, 2.3, 2.0, 1.6, 0.63),
    (2, 2, 2, 1.9, 1.6, 1.5, 0.63), (2, 2, 3, 1.7, 1.5, 1.5, 0.63),
    (2, 3, 0, 2.6, 2.2, 1.7, 0.6), (2, 3, 1, 2.2, 1.9, 1.4, 0.6),
    (2, 3, 2, 1.8, 1.5, 1.3, 0.6), (2, 3, 3, 1.6, 1.3, 1.3, 0.6),
    (2, 4, 0, 2.5, 2.1, 1.5, 0.55), (2, 4, 1, 2.1, 1.7, 1.3, 0.55),
    (2, 4, 2, 1.7, 1.3, 1.1, 0.55), (2, 4, 3, 1.4, 1.2, 1.1, 0.55),
    (3, 0, 0, 2.3, 2.1, 1.8, 0.68), (3, 0, 1, 2.1, 1.9, 1.7, 0.68),
    (3, 0, 2, 1.9, 1.8, 1.6, 0.68), (3, 0, 3, 1.8, 1.7, 1.6, 0.68),
    (3, 1, 0, 1.8, 1.5, 1.1, 0.55), (3, 1, 1, 1.5, 1.2, 0.9, 0.55),
    (3, 1, 2, 1.2, 1.0, 0.8, 0.55), (3, 1, 3, 1.0, 0.9, 0.8, 0.55),
    (3, 4, 0, 1.5, 1.2, 0.8, 0.45), (3, 4, 1, 1.2, 0.9, 0.6, 0.45),
    (3, 4, 2, 0.9, 0.7, 0.6, 0.45), (3, 4, 3, 0.7, 0.6, 0.6, 0.45);

-- Norm catalogue of materials (C in kcal/kgK, as ApriMateriale multiplies it by CalToJ).
CREATE TABLE materiali (ID INTEGER, nr INTEGER DEFAULT 0, cat TEXT, norma TEXT, descr TEXT,
    spess DOUBLE, rho DOUBLE, lambda DOUBLE, C DOUBLE, mu DOUBLE);
INSERT INTO materiali (ID, cat, norma, descr, spess, rho, lambda, C, mu) VALUES
    (1, 'MUR', 'UNI 10351', 'Mattone pieno', 0.12, 1800, 0.72, 0.2, 10),
    (2, 'CLS', 'UNI 10351', 'Calcestruzzo ordinario', 0.2, 2200, 1.28, 0.21, 70),
    (3, 'ISO', 'UNI 10351', 'Polistirene espanso sinterizzato', 0.05, 20, 0.04, 0.3, 60),
    (4, 'INT', 'UNI 10351', 'Intonaco di calce e gesso', 0.015, 1400, 0.7, 0.24, 10),
    (5, 'INA', 'UNI 10351', 'Intercapedine d''aria debolmente ventilata', 0.03, 1.2, 0.17, 0.24, 1);
