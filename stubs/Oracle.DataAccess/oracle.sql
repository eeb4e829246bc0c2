-- Stand-in for Oracle's built-in functions on PostgreSQL (see stubs/Oracle.DataAccess).
CREATE OR REPLACE FUNCTION NVL(anycompatible, anycompatible) RETURNS anycompatible
    AS 'SELECT COALESCE($1, $2)' LANGUAGE sql IMMUTABLE;
