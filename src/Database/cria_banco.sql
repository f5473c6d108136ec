-- Creates the database role "ponto" and the database "pontoafd" that the program reaches
-- through the ODBC data source PontoAFD (src/odbc.ini). Safe to run more than once.
-- Run as the PostgreSQL superuser:
--   runuser -u postgres -- psql -v ON_ERROR_STOP=1 -f src/Database/cria_banco.sql

DO $$
BEGIN
    IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'ponto') THEN
        CREATE ROLE ponto LOGIN PASSWORD 'ponto';
    ELSE
        ALTER ROLE ponto LOGIN PASSWORD 'ponto';
    END IF;
END
$$;

SELECT 'CREATE DATABASE pontoafd OWNER ponto ENCODING ''UTF8'' TEMPLATE template0'
WHERE NOT EXISTS (SELECT 1 FROM pg_database WHERE datname = 'pontoafd')
\gexec

ALTER DATABASE pontoafd OWNER TO ponto;
