-- DataImport's database: the branches, the masters and stock tables that the seeded forms fill,
-- the import definitions that Class_Business runs, and the log of rejected rows.
CREATE TABLE branch (branchid int PRIMARY KEY, branchname text NOT NULL);
CREATE TABLE country (countryname text PRIMARY KEY);
CREATE TABLE state (statename text PRIMARY KEY, countryname text NOT NULL REFERENCES country);
CREATE TABLE city (cityname text PRIMARY KEY, statename text NOT NULL REFERENCES state);
CREATE TABLE item (itemcode text PRIMARY KEY, itemname text NOT NULL, rate numeric NOT NULL);
CREATE TABLE openingstock (branchid int NOT NULL REFERENCES branch, entrydate date NOT NULL, itemcode text NOT NULL REFERENCES item,
    qty numeric NOT NULL, rate numeric NOT NULL, userid int NOT NULL);
CREATE TABLE openingstockbatch (branchid int NOT NULL REFERENCES branch, entrydate date NOT NULL, itemcode text NOT NULL REFERENCES item,
    batchno text NOT NULL, qty numeric NOT NULL, userid int NOT NULL);

-- kind: Export (a sheet's structure, all text, and its prefill rows), Pre (a pick list: its second
-- column holds the values and is named as the sheet column it validates), Check (adds the
-- rejections to importlog) and Save (inserts the good rows). Check and Save read the sheets that
-- import_load loaded, as temporary tables named as the sheets.
CREATE TABLE importdefinition (formname text, kind text, sheetname text, sheetorder int NOT NULL, query text NOT NULL,
    PRIMARY KEY (formname, kind, sheetname));
CREATE TABLE importlog (logid serial PRIMARY KEY, formname text NOT NULL, userid text NOT NULL, "Log" text NOT NULL);

-- Loads the first sheet's CSV at ppath, and each other sheet's CSV beside it (the same name with
-- the other sheet's name in front).
CREATE FUNCTION import_load(pformname text, ppath text) RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    d record;
    dir text := substring(ppath from '^.*[/\\]');
    suffix text;
BEGIN
    FOR d IN SELECT sheetname, query FROM importdefinition WHERE formname = pformname AND kind = 'Export' ORDER BY sheetorder LOOP
        suffix := coalesce(suffix, substr(ppath, length(dir) + length(d.sheetname) + 1));
        EXECUTE format('CREATE TEMP TABLE %I ON COMMIT DROP AS SELECT * FROM (%s) q WITH NO DATA', d.sheetname, d.query);
        EXECUTE format('COPY %I FROM %L WITH (FORMAT csv, HEADER true)', d.sheetname, dir || d.sheetname || suffix);
    END LOOP;
END $$;

CREATE FUNCTION import_exportlog(pformname text, puserid text, ppath text) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    EXECUTE format('COPY (SELECT "Log" FROM importlog WHERE formname = %L AND userid = %L ORDER BY logid) TO %L WITH (FORMAT csv, HEADER true)',
        pformname, puserid, ppath);
END $$;

INSERT INTO branch VALUES (1, 'Head Office'), (2, 'City Branch');
INSERT INTO country VALUES ('India'), ('Nepal');
INSERT INTO state VALUES ('Kerala', 'India'), ('Bagmati', 'Nepal');
INSERT INTO city VALUES ('Kochi', 'Kerala');
INSERT INTO item VALUES ('ITM001', 'Steel Rod', 120), ('ITM002', 'Copper Wire', 85.5), ('ITM003', 'PVC Pipe', 40);

INSERT INTO importdefinition VALUES
('CountryMaster', 'Export', 'CountryMaster', 1, 'SELECT NULL::text AS "CountryName"'),
('CountryMaster', 'Check', 'CountryMaster', 1, $q$INSERT INTO importlog (formname, userid, "Log")
    SELECT @formname, @userid, 'Country ' || coalesce(s."CountryName", '(blank)') || ' is blank or exists' FROM "CountryMaster" s
    WHERE s."CountryName" IS NULL OR s."CountryName" IN (SELECT countryname FROM country)$q$),
('CountryMaster', 'Save', 'CountryMaster', 1, $q$INSERT INTO country SELECT DISTINCT s."CountryName" FROM "CountryMaster" s
    WHERE s."CountryName" NOT IN (SELECT countryname FROM country)$q$),

('StateMaster', 'Export', 'StateMaster', 1, 'SELECT NULL::text AS "StateName", NULL::text AS "CountryName"'),
('StateMaster', 'Pre', 'CountryList', 1, 'SELECT 1 AS sno, countryname AS "CountryName" FROM country ORDER BY countryname'),
('StateMaster', 'Check', 'StateMaster', 1, $q$INSERT INTO importlog (formname, userid, "Log")
    SELECT @formname, @userid, 'State ' || coalesce(s."StateName", '(blank)') || ': blank, exists or unknown country' FROM "StateMaster" s
    WHERE s."StateName" IS NULL OR s."StateName" IN (SELECT statename FROM state) OR coalesce(s."CountryName", '') NOT IN (SELECT countryname FROM country)$q$),
('StateMaster', 'Save', 'StateMaster', 1, $q$INSERT INTO state SELECT s."StateName", s."CountryName" FROM "StateMaster" s
    WHERE s."StateName" NOT IN (SELECT statename FROM state) AND s."CountryName" IN (SELECT countryname FROM country)$q$),

('CityMaster', 'Export', 'CityMaster', 1, 'SELECT NULL::text AS "CityName", NULL::text AS "StateName"'),
('CityMaster', 'Pre', 'StateList', 1, 'SELECT 1 AS sno, statename AS "StateName" FROM state ORDER BY statename'),
('CityMaster', 'Check', 'CityMaster', 1, $q$INSERT INTO importlog (formname, userid, "Log")
    SELECT @formname, @userid, 'City ' || coalesce(s."CityName", '(blank)') || ': blank, exists or unknown state' FROM "CityMaster" s
    WHERE s."CityName" IS NULL OR s."CityName" IN (SELECT cityname FROM city) OR coalesce(s."StateName", '') NOT IN (SELECT statename FROM state)$q$),
('CityMaster', 'Save', 'CityMaster', 1, $q$INSERT INTO city SELECT s."CityName", s."StateName" FROM "CityMaster" s
    WHERE s."CityName" NOT IN (SELECT cityname FROM city) AND s."StateName" IN (SELECT statename FROM state)$q$),

('ItemOpeningStock', 'Export', 'ItemOpeningStock', 1, 'SELECT itemcode AS "ItemCode", ''0'' AS "Qty", rate::text AS "Rate" FROM item ORDER BY itemcode'),
('ItemOpeningStock', 'Pre', 'ItemList', 1, 'SELECT itemname AS "ItemName", itemcode AS "ItemCode" FROM item ORDER BY itemcode'),
('ItemOpeningStock', 'Check', 'ItemOpeningStock', 1, $q$INSERT INTO importlog (formname, userid, "Log")
    SELECT @formname, @userid, 'Item ' || coalesce(s."ItemCode", '(blank)') || ': unknown item, or Qty or Rate not a number' FROM "ItemOpeningStock" s
    WHERE coalesce(s."ItemCode", '') NOT IN (SELECT itemcode FROM item) OR coalesce(s."Qty", '') !~ '^\d+(\.\d+)?$' OR coalesce(s."Rate", '') !~ '^\d+(\.\d+)?$'$q$),
('ItemOpeningStock', 'Save', 'ItemOpeningStock', 1, $q$INSERT INTO openingstock
    SELECT @branchid::int, @entrydate, s."ItemCode", s."Qty"::numeric, s."Rate"::numeric, @userid::int FROM "ItemOpeningStock" s
    WHERE s."ItemCode" IN (SELECT itemcode FROM item) AND s."Qty" ~ '^\d+(\.\d+)?$' AND s."Rate" ~ '^\d+(\.\d+)?$'$q$),

('ItemOpeningStockBatch', 'Export', 'ItemOpeningStockBatch', 1, 'SELECT NULL::text AS "ItemCode", NULL::text AS "Qty", NULL::text AS "Rate"'),
('ItemOpeningStockBatch', 'Export', 'Batch', 2, 'SELECT NULL::text AS "ItemCode", NULL::text AS "BatchNo", NULL::text AS "Qty"'),
('ItemOpeningStockBatch', 'Pre', 'ItemList', 1, 'SELECT itemname AS "ItemName", itemcode AS "ItemCode" FROM item ORDER BY itemcode'),
('ItemOpeningStockBatch', 'Check', 'ItemOpeningStockBatch', 1, $q$INSERT INTO importlog (formname, userid, "Log")
    SELECT @formname, @userid, 'Item ' || coalesce(s."ItemCode", '(blank)') || ': unknown item, or Qty or Rate not a number' FROM "ItemOpeningStockBatch" s
    WHERE coalesce(s."ItemCode", '') NOT IN (SELECT itemcode FROM item) OR coalesce(s."Qty", '') !~ '^\d+(\.\d+)?$' OR coalesce(s."Rate", '') !~ '^\d+(\.\d+)?$'$q$),
('ItemOpeningStockBatch', 'Check', 'Batch', 2, $q$INSERT INTO importlog (formname, userid, "Log")
    SELECT @formname, @userid, 'Batch ' || coalesce(b."BatchNo", '(blank)') || ': item not on the first sheet, or Qty not a number' FROM "Batch" b
    WHERE b."BatchNo" IS NULL OR coalesce(b."ItemCode", '') NOT IN (SELECT coalesce("ItemCode", '') FROM "ItemOpeningStockBatch") OR coalesce(b."Qty", '') !~ '^\d+(\.\d+)?$'$q$),
('ItemOpeningStockBatch', 'Save', 'ItemOpeningStockBatch', 1, $q$INSERT INTO openingstock
    SELECT @branchid::int, @entrydate, s."ItemCode", s."Qty"::numeric, s."Rate"::numeric, @userid::int FROM "ItemOpeningStockBatch" s
    WHERE s."ItemCode" IN (SELECT itemcode FROM item) AND s."Qty" ~ '^\d+(\.\d+)?$' AND s."Rate" ~ '^\d+(\.\d+)?$'$q$),
('ItemOpeningStockBatch', 'Save', 'Batch', 2, $q$INSERT INTO openingstockbatch
    SELECT @branchid::int, @entrydate, b."ItemCode", b."BatchNo", b."Qty"::numeric, @userid::int FROM "Batch" b
    WHERE b."BatchNo" IS NOT NULL AND b."ItemCode" IN (SELECT itemcode FROM item) AND b."Qty" ~ '^\d+(\.\d+)?$'$q$);
