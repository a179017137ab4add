-- Stand-in for SQL Server's built-in functions and behaviour that the code's T-SQL relies on,
-- defined in PostgreSQL (loaded by stubs/SqlServer/start; the C# stand-in rewrites the rest).
CREATE EXTENSION IF NOT EXISTS citext;   -- text columns compare case-insensitively, as SQL Server's collation does

-- '+' on strings concatenates (NULL + 'x' is NULL, as in SQL Server)
DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+' AND oprleft = 'text'::regtype AND oprright = 'text'::regtype) THEN
    CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
  END IF;
END $$;

CREATE OR REPLACE FUNCTION getdate() RETURNS timestamp LANGUAGE sql AS 'SELECT localtimestamp::timestamp(3)';
CREATE OR REPLACE FUNCTION newid() RETURNS uuid LANGUAGE sql AS 'SELECT gen_random_uuid()';
CREATE OR REPLACE FUNCTION len(text) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';

-- SELECT ... INTO #temp: the new table's text columns become citext, so they compare as SQL Server's do
CREATE OR REPLACE PROCEDURE compat_ci(t regclass) LANGUAGE plpgsql AS $$
DECLARE c record;
BEGIN
  FOR c IN SELECT attname FROM pg_attribute WHERE attrelid = t AND attnum > 0 AND NOT attisdropped
             AND atttypid IN ('text'::regtype, 'varchar'::regtype, 'bpchar'::regtype) LOOP
    EXECUTE format('ALTER TABLE %s ALTER COLUMN %I TYPE citext', t, c.attname);
  END LOOP;
END $$;

-- Codes that SQL Server compares ignoring trailing spaces are kept without them (trigger rtrim_kodlar
-- on the tables whose jobs compare padded codes; see schema.sql)
CREATE OR REPLACE FUNCTION rtrim_kodlar() RETURNS trigger LANGUAGE plpgsql AS $$
DECLARE j jsonb := to_jsonb(NEW); k text;
BEGIN
  FOREACH k IN ARRAY TG_ARGV LOOP
    IF jsonb_typeof(j -> k) = 'string' THEN j := jsonb_set(j, ARRAY[k], to_jsonb(rtrim(j ->> k))); END IF;
  END LOOP;
  NEW := jsonb_populate_record(NEW, j);
  RETURN NEW;
END $$;

-- Names as the schema spells them (filled by start): result columns come back spelt so, not in lower case
CREATE TABLE IF NOT EXISTS compat_names (name text PRIMARY KEY);

-- number * CONVERT(char(1), flag): SQL Server converts the text to a number
CREATE OR REPLACE FUNCTION compat_mul(numeric, bpchar) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT $1 * $2::numeric';
DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '*' AND oprleft = 'numeric'::regtype AND oprright = 'bpchar'::regtype) THEN
    CREATE OPERATOR * (LEFTARG = numeric, RIGHTARG = bpchar, FUNCTION = compat_mul);
  END IF;
END $$;

-- @@IDENTITY: the last identity value made on this connection, NULL before any
CREATE OR REPLACE FUNCTION compat_identity() RETURNS bigint LANGUAGE plpgsql AS
  'BEGIN RETURN lastval(); EXCEPTION WHEN object_not_in_prerequisite_state THEN RETURN NULL; END';

-- After SET IDENTITY_INSERT t ON and an insert of explicit ids, the identity goes on from the largest id, as on SQL Server
CREATE OR REPLACE PROCEDURE compat_reseed(t regclass) LANGUAGE plpgsql AS $$
DECLARE c record; m bigint;
BEGIN
  FOR c IN SELECT attname FROM pg_attribute WHERE attrelid = t AND attidentity <> '' LOOP
    EXECUTE format('SELECT max(%I) FROM %s', c.attname, t) INTO m;
    IF m IS NOT NULL THEN PERFORM setval(pg_get_serial_sequence(t::text, c.attname), m); END IF;
  END LOOP;
END $$;
