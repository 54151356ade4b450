-- Hourly climate file DATI/datiOrari.mdb (read through OleDb): a full year, 8760 rows a
-- province in month, day, hour order, made from the monthly values of zenvozo.db (attached
-- as z) with a daily swing. SAMPLE DATA. temp in °C, radDir and radDif on the horizontal in
-- Wh/m² for the hour, press the vapour pressure in Pa, vVent in m/s.
CREATE TABLE datiOrari (sigla TEXT, mese INTEGER, giorno INTEGER, ora INTEGER, temp DOUBLE,
    radDir DOUBLE, radDif DOUBLE, press DOUBLE, vVent DOUBLE);

CREATE TEMP TABLE mensili AS
    WITH RECURSIVE m(mese) AS (SELECT 1 UNION ALL SELECT mese + 1 FROM m WHERE mese < 12)
    SELECT p.sigla, m.mese, p.vento, p.latGr + p.latPr / 60.0 AS lat,
        CASE m.mese WHEN 1 THEN t.m1 WHEN 2 THEN t.m2 WHEN 3 THEN t.m3 WHEN 4 THEN t.m4
            WHEN 5 THEN t.m5 WHEN 6 THEN t.m6 WHEN 7 THEN t.m7 WHEN 8 THEN t.m8
            WHEN 9 THEN t.m9 WHEN 10 THEN t.m10 WHEN 11 THEN t.m11 ELSE t.m12 END AS temp,
        CASE m.mese WHEN 1 THEN v.m1 WHEN 2 THEN v.m2 WHEN 3 THEN v.m3 WHEN 4 THEN v.m4
            WHEN 5 THEN v.m5 WHEN 6 THEN v.m6 WHEN 7 THEN v.m7 WHEN 8 THEN v.m8
            WHEN 9 THEN v.m9 WHEN 10 THEN v.m10 WHEN 11 THEN v.m11 ELSE v.m12 END AS press,
        CASE m.mese WHEN 1 THEN d.m1 WHEN 2 THEN d.m2 WHEN 3 THEN d.m3 WHEN 4 THEN d.m4
            WHEN 5 THEN d.m5 WHEN 6 THEN d.m6 WHEN 7 THEN d.m7 WHEN 8 THEN d.m8
            WHEN 9 THEN d.m9 WHEN 10 THEN d.m10 WHEN 11 THEN d.m11 ELSE d.m12 END AS swing,
        CASE m.mese WHEN 1 THEN b.m1 WHEN 2 THEN b.m2 WHEN 3 THEN b.m3 WHEN 4 THEN b.m4
            WHEN 5 THEN b.m5 WHEN 6 THEN b.m6 WHEN 7 THEN b.m7 WHEN 8 THEN b.m8
            WHEN 9 THEN b.m9 WHEN 10 THEN b.m10 WHEN 11 THEN b.m11 ELSE b.m12 END AS dirMJ,
        CASE m.mese WHEN 1 THEN f.m1 WHEN 2 THEN f.m2 WHEN 3 THEN f.m3 WHEN 4 THEN f.m4
            WHEN 5 THEN f.m5 WHEN 6 THEN f.m6 WHEN 7 THEN f.m7 WHEN 8 THEN f.m8
            WHEN 9 THEN f.m9 WHEN 10 THEN f.m10 WHEN 11 THEN f.m11 ELSE f.m12 END AS difMJ,
        CASE m.mese WHEN 1 THEN w.m1 WHEN 2 THEN w.m2 WHEN 3 THEN w.m3 WHEN 4 THEN w.m4
            WHEN 5 THEN w.m5 WHEN 6 THEN w.m6 WHEN 7 THEN w.m7 WHEN 8 THEN w.m8
            WHEN 9 THEN w.m9 WHEN 10 THEN w.m10 WHEN 11 THEN w.m11 ELSE w.m12 END AS omega
    FROM z.prov p CROSS JOIN m
        JOIN z.temper t ON t.ID = p.ID
        JOIN z.pressioni v ON v.ID = p.ID
        JOIN z.deltaT d ON d.ID = p.ID
        JOIN z.IrrMese b ON b.ID = p.ID AND b.orient = 0
        JOIN z.IrrMese f ON f.ID = p.ID AND f.orient = 6
        JOIN z.omegaS w ON w.lat = CAST(round(p.latGr + p.latPr / 60.0) AS INTEGER);

-- Each hour's share of the day's irradiation follows the sun between sunrise and sunset.
CREATE TEMP TABLE ore AS
    WITH RECURSIVE g(n) AS (SELECT 0 UNION ALL SELECT n + 1 FROM g WHERE n < 364),
    h(ora) AS (SELECT 1 UNION ALL SELECT ora + 1 FROM h WHERE ora < 24)
    SELECT CAST(strftime('%m', '2023-01-01', '+' || n || ' days') AS INTEGER) AS mese,
           CAST(strftime('%d', '2023-01-01', '+' || n || ' days') AS INTEGER) AS giorno, ora
    FROM g, h;

INSERT INTO datiOrari
    SELECT sigla, mese, giorno, ora, temp, dirMJ * 1000 / 3.6 * q / sum(q) OVER giornata,
           difMJ * 1000 / 3.6 * q / sum(q) OVER giornata, press, vento
    FROM (SELECT m.sigla, o.mese, o.giorno, o.ora, m.press, m.vento, m.dirMJ, m.difMJ,
                 m.temp + 0.5 * m.swing * cos(2 * pi() * (o.ora - 15) / 24) AS temp,
                 max(cos(pi() * (o.ora - 12.5) / (2 * m.omega / 15)), 0) AS q
          FROM mensili m JOIN ore o ON o.mese = m.mese)
    WINDOW giornata AS (PARTITION BY sigla, mese, giorno)
    ORDER BY sigla, mese, giorno, ora;
