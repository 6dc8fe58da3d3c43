-- Stand-in for the Oracle server: what the program's SQL calls of Oracle's, created in PostgreSQL.
CREATE OR REPLACE FUNCTION nvl(anycompatible, anycompatible) RETURNS anycompatible
    LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';
CREATE OR REPLACE FUNCTION decode(anycompatible, anycompatible, anycompatible, anycompatible) RETURNS anycompatible
    LANGUAGE sql IMMUTABLE AS 'SELECT CASE WHEN $1 IS NOT DISTINCT FROM $2 THEN $3 ELSE $4 END';
-- DUAL, whose column SYSDATE gives the server's date and time as Oracle's SYSDATE does.
CREATE OR REPLACE VIEW dual AS SELECT 'X'::varchar(1) AS dummy, LOCALTIMESTAMP(0) AS sysdate;
