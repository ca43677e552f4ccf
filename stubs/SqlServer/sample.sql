-- Sample recordings for the SQL Server stand-in (SQLite): 25 rows, every sixth one in progress.
WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 25)
INSERT INTO SessionRecordings
SELECT i, datetime('2026-12-01 08:00', '+' || (i * 7) || ' hours'), 'HOST-' || (100 + i),
    CASE i % 3 WHEN 0 THEN 'Remote Desktop' WHEN 1 THEN 'Remote Control' ELSE 'File Transfer' END,
    'tech' || (i % 4), 'CORP\admin' || (i % 2), 'rec' || (100 + i) || '.rsr', i % 6 = 0,
    'Site ' || (i % 5), '10.1.0.' || i, CASE WHEN i % 6 = 0 THEN '' ELSE '00:' || (10 + i) || ':05' END
FROM n;
