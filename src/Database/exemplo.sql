-- Example data for the README's example only: one company, one branch, the installation row,
-- the user ADMIN, the database version, the closing day of the time-keeping period and the
-- initialisation parameters. Safe to run more than once (existing rows are replaced).
-- Run as the owner role, after schema.sql:
--   psql -v ON_ERROR_STOP=1 -h 127.0.0.1 -U ponto -d pontoafd -f src/Database/exemplo.sql

BEGIN;

-- The installation row: start-up only checks that PARAMETRO_INSTALACAO has a row.
INSERT INTO PARAMETRO_INSTALACAO (parInsNroSequencial, parInsConteudoParam)
VALUES (1, 'Instalação de exemplo')
ON CONFLICT (parInsNroSequencial) DO UPDATE SET parInsConteudoParam = EXCLUDED.parInsConteudoParam;

-- One company and one branch. The company list shows "001 - EMPRESA EXEMPLO LTDA".
INSERT INTO EMPRESA (empCodEmpresa, empRazaoSocial, empReserva, empChaveAtivacao)
VALUES ('001', 'EMPRESA EXEMPLO LTDA', NULL, 0)
ON CONFLICT (empCodEmpresa) DO UPDATE SET
    empRazaoSocial = EXCLUDED.empRazaoSocial,
    empReserva = EXCLUDED.empReserva,
    empChaveAtivacao = EXCLUDED.empChaveAtivacao;

INSERT INTO FILIAL (filCodEmpresa, filNroFilial, filNomeFilial)
VALUES ('001', 1, 'MATRIZ')
ON CONFLICT (filCodEmpresa, filNroFilial) DO UPDATE SET filNomeFilial = EXCLUDED.filNomeFilial;

-- The user ADMIN, active (Situacao 0).
INSERT INTO SIS_USUARIO (Codigo, Nome, Situacao)
VALUES ('ADMIN', 'Administrador', 0)
ON CONFLICT (Codigo) DO UPDATE SET Nome = EXCLUDED.Nome, Situacao = EXCLUDED.Situacao;

-- Database version shown by "Sobre o programa..." as 7.7.00(SP01) - 01/01/2024.
INSERT INTO DB_VERSAO (dbvVersao, dbvDataGeracao)
VALUES ('770001SP01', DATE '2024-01-01')
ON CONFLICT (dbvVersao) DO UPDATE SET dbvDataGeracao = EXCLUDED.dbvDataGeracao;

-- Time-keeping parameter 3, the closing day of the period, shared by all companies ('000').
-- 0 = calendar month; a day d (e.g. 20) makes competence 202402 run from 21/01 to 20/02/2024.
INSERT INTO CPA_PARAMETRO (CodEmpresa, Codigo, Descricao, Valor)
VALUES ('000', 3, 'Dia de fechamento do ponto', '0')
ON CONFLICT (CodEmpresa, Codigo) DO UPDATE SET Descricao = EXCLUDED.Descricao, Valor = EXCLUDED.Valor;

-- Initialisation parameters 1-16, read when a company is selected. "1" would make that register
-- shared (company '000'); "0" keeps it per company. 11 and 14 are numbers; 15 and 16 are 1 or 2.
INSERT INTO PARAMETRO_INICIALIZACAO (parIniNroParam, parIniConteudo) VALUES
    (1,  '0'),   -- lotação
    (2,  '0'),   -- centro de custo
    (3,  '0'),   -- cargo
    (4,  '0'),   -- curso
    (5,  '0'),   -- prestador
    (6,  '0'),   -- plano contábil
    (7,  '0'),   -- rubrica
    (8,  '0'),   -- tipo de folha
    (9,  '0'),   -- horário
    (10, '0'),   -- benefícios
    (11, '0'),   -- insalubridade e CIPA
    (12, '0'),   -- equipamentos
    (13, '0'),   -- exame médico
    (14, '0'),   -- número da matrícula
    (15, '1'),   -- controle da matrícula
    (16, '1')    -- matrícula por empresa / matriz
ON CONFLICT (parIniNroParam) DO UPDATE SET parIniConteudo = EXCLUDED.parIniConteudo;

COMMIT;
