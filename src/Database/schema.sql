-- Tables of the punch-clock (AFD) import program, in PostgreSQL.
--
-- Only the tables and columns that the program's statements (and the replacement libraries)
-- read or write. The program writes identifiers in mixed case without quotes, so they are left
-- unquoted here too and PostgreSQL folds them to lower case. Dates are "date" columns: the
-- program sets DateStyle='European' after connecting and sends 'dd/mm/yyyy' literals.
-- Codes such as the company code '001' are text; Competencia is yyyymm as an integer.
--
-- Safe to run more than once. Run as the owner role, after cria_banco.sql:
--   psql -v ON_ERROR_STOP=1 -h 127.0.0.1 -U ponto -d pontoafd -f src/Database/schema.sql

SET client_min_messages = warning;

------------------------------------------------------------------------------------------------
-- Installation, company and branch
------------------------------------------------------------------------------------------------

-- Read by o77CRLib.33.vb CR_fSistemaInicializado (SELECT *): the system counts as initialised
-- when the table has any row (otherwise message 23 at start-up). No column is read; one is
-- needed to hold the row.
CREATE TABLE IF NOT EXISTS PARAMETRO_INSTALACAO (
    parInsNroSequencial  smallint     PRIMARY KEY,
    parInsConteudoParam  varchar(255)
);

-- Company list of the main window (CRObsoletas.vb CR_sCarregaEmpresas: code and name, rows with
-- empReserva '1' left out, NULL allowed) and the company row read by the company manager when a
-- company is selected (name and activation key).
CREATE TABLE IF NOT EXISTS EMPRESA (
    empCodEmpresa     varchar(3)    PRIMARY KEY,
    empRazaoSocial    varchar(150)  NOT NULL,
    empReserva        varchar(1),
    empChaveAtivacao  integer
);

-- Branches: o77CRLib.20.vb CR_fCadFilialVazio counts filNroFilial (no rows: message 149 and the
-- program closes). The name is what the branch lists of the code show (CRObsoletas.vb,
-- o77CRLib.37.vb).
CREATE TABLE IF NOT EXISTS FILIAL (
    filCodEmpresa  varchar(3)    NOT NULL,
    filNroFilial   smallint      NOT NULL,
    filNomeFilial  varchar(100),
    PRIMARY KEY (filCodEmpresa, filNroFilial)
);

-- Initialisation parameters 1-16, read in order when a company is selected
-- (o76ParametroInicializacao.vb, CR77Lib.vb CR_f76LeParamInicializacao). Content "1" means the
-- shared code '000'; parameters 11 and 14 must be numeric, 15 and 16 are 1 or 2.
CREATE TABLE IF NOT EXISTS PARAMETRO_INICIALIZACAO (
    parIniNroParam  smallint      PRIMARY KEY,
    parIniConteudo  varchar(255)
);

-- Global, company and branch parameters: read by the data-access library (CR_fGetParamGEF,
-- CR_fGetParametrosSistema; parameter 6 is the customisation id) and by
-- o77CRLib.28.vb CR_fGetParamGlobal (MDICustom.vb start-up), CRObsoletas.vb CR_sCarregaParEmp,
-- o77CRLib.30.vb CR_fPesqPrFil.
CREATE TABLE IF NOT EXISTS PARAMETRO_GLOBAL (
    parGloNroSequencial  smallint      PRIMARY KEY,
    parGloConteudoParam  varchar(255)
);

CREATE TABLE IF NOT EXISTS PARAMETRO_EMPRESA (
    parEmpCodEmpresa     varchar(3)    NOT NULL,
    parEmpNroSequencial  smallint      NOT NULL,
    parEmpConteudoParam  varchar(255),
    PRIMARY KEY (parEmpCodEmpresa, parEmpNroSequencial)
);

CREATE TABLE IF NOT EXISTS PARAMETRO_FILIAL (
    parFilCodEmpresa     varchar(3)    NOT NULL,
    parFilNroFilial      smallint      NOT NULL,
    parFilNroSequencial  smallint      NOT NULL,
    parFilConteudoParam  varchar(255),
    PRIMARY KEY (parFilCodEmpresa, parFilNroFilial, parFilNroSequencial)
);

-- Time-keeping parameters (o77CadParametro.vb Carrega, L_LIB.vb CR_f77GetParamPonto): rows of
-- company '000' (shared) and of the selected company, ordered by Codigo, CodEmpresa. Valor is
-- text, converted with CShort for the numeric codes (3 = closing day of the period,
-- 31 = folder of the AFD files).
CREATE TABLE IF NOT EXISTS CPA_PARAMETRO (
    CodEmpresa  varchar(3)    NOT NULL,
    Codigo      smallint      NOT NULL,
    Descricao   varchar(100),
    Valor       varchar(255),
    PRIMARY KEY (CodEmpresa, Codigo)
);

------------------------------------------------------------------------------------------------
-- Users, stations, profiles, options, audit, database version
------------------------------------------------------------------------------------------------

-- Users: CR77Lib.4.vb CR_fGetUsuarioSistema (Codigo, Situacao <> 1, so Situacao must not be
-- NULL for an active user); o77CRLib.10.vb CR_f77BuscaUltimoAcesso (the ...Ant columns, shown
-- by f77InfoSessao when module option 9/9 is "1"; DataAcessoAnt is written as a date,
-- HoraAcessoAnt as 'hh:mm:ss'). Nome is the user's name (o77CRLib.27.vb CR_fGetNomeUsuario).
CREATE TABLE IF NOT EXISTS SIS_USUARIO (
    Codigo                   varchar(20)   PRIMARY KEY,
    Nome                     varchar(100),
    Situacao                 smallint      NOT NULL DEFAULT 0,
    DataAcessoAnt            date,
    HoraAcessoAnt            varchar(8),
    EstacaoAcessoAnt         varchar(50),
    TentativasSemSucessoAnt  smallint
);

-- System administrators: the same last-access columns, read by o77CRLib.10.vb
-- CR_f77BuscaUltimoAcesso when the session is a system administrator.
CREATE TABLE IF NOT EXISTS SIS_ADMIN (
    UserID                   varchar(20)   PRIMARY KEY,
    DataAcessoAnt            date,
    HoraAcessoAnt            varchar(8),
    EstacaoAcessoAnt         varchar(50),
    TentativasSemSucessoAnt  smallint
);

-- Station numbers: CR77Lib.4.vb CR_f77GetIDEstacao looks a station up by name and otherwise
-- inserts VALUES ('<name>', max+1) without a column list, so the columns are in this order.
CREATE TABLE IF NOT EXISTS SIS_ESTACAO_TRABALHO (
    NomeEstacao  varchar(50)   PRIMARY KEY,
    NroEstacao   smallint      NOT NULL
);

-- Stations a user entered a module from (only when module option 9/5 is not 0):
-- o77CRLib.19.vb CR_f77VerifEntradaEstacao reads it, o77CRLib.17.vb CR_f77SalvaEntradaModulo
-- inserts VALUES ('<USER>', '<station>', <module>) without a column list (this order). The
-- station may carry a 5-digit suffix (option 9/11).
CREATE TABLE IF NOT EXISTS SIS_USUARIO_ESTACAO (
    Codigo   varchar(20)   NOT NULL,
    Estacao  varchar(60)   NOT NULL,
    Modulo   smallint      NOT NULL,
    PRIMARY KEY (Codigo, Estacao, Modulo)
);

-- Profiles of a user and companies of a profile: CRObsoletas.vb CR_sCarregaEmpresas limits the
-- company list through them for users of level > 0.
CREATE TABLE IF NOT EXISTS SIS_USUARIO_PERFIL (
    CodUsuario  varchar(20)   NOT NULL,
    CodPerfil   varchar(20)   NOT NULL,
    PRIMARY KEY (CodUsuario, CodPerfil)
);

CREATE TABLE IF NOT EXISTS SIS_PERFIL_EMPRESA (
    CodPerfil   varchar(20)   NOT NULL,
    CodEmpresa  varchar(3)    NOT NULL,
    PRIMARY KEY (CodPerfil, CodEmpresa)
);

-- Module options, read by the data-access library CR_fGetOpcaoModulo(module, option, value)
-- (options 9/5, 9/6, 9/9, 9/10, 9/11, 9/12) and by o77CRLib.40.vb.
CREATE TABLE IF NOT EXISTS SIS_OPCAO_MODULO (
    cfgNroModulo    smallint      NOT NULL,
    cfgNroOpcao     smallint      NOT NULL,
    cfgTipo         smallint      NOT NULL,
    cfgValorString  varchar(255),
    cfgValorInt     integer,
    cfgValorDec     numeric,
    cfgValorData    date,
    PRIMARY KEY (cfgNroModulo, cfgNroOpcao, cfgTipo)
);

-- Audit lines written by the audit library (entry into the module, refused entry).
CREATE TABLE IF NOT EXISTS SIS_TRILHA_AUDITORIA (
    traDataHora     timestamp,
    traCodEmpresa   varchar(3),
    traUserID       varchar(20),
    traNomeEstacao  varchar(50),
    traNroModulo    smallint,
    traDescricao    varchar(255)
);

-- Database versions: o77CRLib.3.vb CR_f76GetDBVersao (dbvVersao >= '770', text such as
-- '770001SP01'), o77CRLib.10.vb CR_f77CarregaDBVersao and CR77Lib.9.vb VersaoAtualModulos; shown
-- by f77InfoSessao.
CREATE TABLE IF NOT EXISTS DB_VERSAO (
    dbvVersao       varchar(20)   PRIMARY KEY,
    dbvDataGeracao  date
);

-- Additional update services run: o77CRLib_Class.vb CR_f77CarregaServAtlAdic (shown by
-- f77InfoSessao) and CR_f77ExecutouServico.
CREATE TABLE IF NOT EXISTS SIS_CONTROLE_SERVICO (
    Versao        varchar(20)   NOT NULL,
    NroServico    smallint      NOT NULL,
    DataExecucao  date,
    PRIMARY KEY (Versao, NroServico)
);

------------------------------------------------------------------------------------------------
-- Clocks, people and schedules read by the import
------------------------------------------------------------------------------------------------

-- Time clocks: o77CadDispositivo.vb Carrega (SELECT * ... WHERE Situacao = 0 ORDER BY Codigo),
-- which fills the device list of f77Importacao; Inclui/Edita write the same columns.
CREATE TABLE IF NOT EXISTS CPA_DISPOSITIVO (
    Codigo             smallint      PRIMARY KEY,
    Denominacao        varchar(100),
    TipoComunicacao    smallint,
    ModoComunicacao    smallint,
    Catraca            smallint,
    COMNroDispositivo  varchar(10),
    COMPorta           varchar(10),
    COMVelocidade      smallint,
    Situacao           smallint      NOT NULL DEFAULT 0,
    CodLocal           smallint,
    EndIP              varchar(15),
    PortaTCP           integer,
    CodFabricante      smallint,
    NroFabricacaoREP   varchar(17),
    CodEmpLotac        varchar(3),
    CodLotacao         varchar(20)
);

-- People, joined on the person code by o77CadPessoa.vb BuscaPIS for every punch of an AFD file
-- (P.*, ME.*, PIS, lotação, union, person type; the PIS is compared as text) and, when the
-- person is found, by BuscaHorarioPessoa (schedule of PESSOA_FIS_FUNC with RGL_HORARIO and
-- RGL_GRUPO_HORARIO). An unknown PIS gives person 0 and the punch is still stored.
CREATE TABLE IF NOT EXISTS CPA_PESSOA (
    CodPessoa       integer       PRIMARY KEY,
    Cracha          varchar(20),
    VIP             smallint,
    TipoMarcacao    smallint,
    MarcaIntervalo  smallint,
    TipoHorario     smallint
);

CREATE TABLE IF NOT EXISTS MATRICULA_EXTERNA (
    mteCodPessoa       integer       PRIMARY KEY,
    mteCodEmpresa      varchar(3),
    mteNroFilial       smallint,
    mteNroMatrExterno  integer,
    mteCodAgrupMatr    varchar(20),
    mteNomeExtenso     varchar(100)
);

CREATE TABLE IF NOT EXISTS PESSOA_FISICA (
    pfiCodPessoa        integer       PRIMARY KEY,
    pfiPISNumeroDigito  varchar(12)
);

CREATE TABLE IF NOT EXISTS PESSOA_FIS_FUNC (
    pffCodPessoa     integer       PRIMARY KEY,
    pffCodSindicato  varchar(20),
    pffCodHorario    varchar(20)
);

CREATE TABLE IF NOT EXISTS PESSOA_FUNC (
    pfuCodPessoa   integer       PRIMARY KEY,
    pfuCodLotacao  varchar(20)
);

CREATE TABLE IF NOT EXISTS PESSOA_PESS (
    pesCodPessoa   integer       PRIMARY KEY,
    pesTipoPessoa  varchar(20)
);

-- Schedules and schedule groups (weekly and monthly hours, read as Double).
CREATE TABLE IF NOT EXISTS RGL_HORARIO (
    CodEmpresa  varchar(3)    NOT NULL,
    CodHorario  varchar(20)   NOT NULL,
    Descricao   varchar(100),
    CodGrupo    varchar(20),
    PRIMARY KEY (CodEmpresa, CodHorario)
);

CREATE TABLE IF NOT EXISTS RGL_GRUPO_HORARIO (
    CodEmpresa  varchar(3)    NOT NULL,
    CodGrupo    varchar(20)   NOT NULL,
    CHMensal    numeric(7,2),
    CHSemanal   numeric(7,2),
    PRIMARY KEY (CodEmpresa, CodGrupo)
);

------------------------------------------------------------------------------------------------
-- Written by the import (f77Importacao.vb fImporta, o77AFDGerenciador.vb)
------------------------------------------------------------------------------------------------

-- Header (type 1 record) of the AFD files, one row per competence. o77AFDGerenciador.vb
-- AFDGravaTR1 inserts it with INSERT INTO CPA_AFD_TR1 VALUES (...) and no column list, so the
-- columns must stay in exactly this order; an existing competence is updated instead.
-- BuscaAFDTR1 reads it back (Sequencia + 1 for the next file). Field widths are those of the
-- header positions read by fImporta.
CREATE TABLE IF NOT EXISTS CPA_AFD_TR1 (
    Competencia     integer       PRIMARY KEY,   -- yyyymm
    TipoEmpregador  smallint,
    NroCadRF        varchar(14),                 -- CNPJ/CPF
    NroCEI          varchar(12),
    RazaoSocial     varchar(150),
    NroFabricaREP   varchar(17),
    DataInicial     date,
    DataFinal       date,
    DataGeracao     date,
    HoraGeracao     varchar(4),                  -- hhmm
    Sequencia       integer
);

-- Punches (type 3 records). o77AFDGerenciador.vb AFDGravaTR3 looks for competence + PIS + date +
-- time and inserts only when absent, so a punch is stored once.
CREATE TABLE IF NOT EXISTS CPA_AFD_TR3 (
    Competencia    integer       NOT NULL,       -- yyyymm
    NroPIS         varchar(12)   NOT NULL,
    DataMarcacao   date          NOT NULL,
    HoraMarcacao   varchar(4)    NOT NULL,       -- hhmm
    Desconsidera   smallint,
    NroFabricaREP  varchar(17),
    PontoWEB       smallint,
    CodPessoa      integer,
    PRIMARY KEY (Competencia, NroPIS, DataMarcacao, HoraMarcacao)
);

-- Days left to be processed: after each file fImporta looks for person + competence + day index
-- and inserts (Competencia, CodPessoa, Indice, DiaPendente, 3) only when absent. Indice is the
-- day number within the period (negative for a day before it).
CREATE TABLE IF NOT EXISTS CPA_PROC_PENDENTE (
    Competencia  integer       NOT NULL,         -- yyyymm
    CodPessoa    integer       NOT NULL,
    Indice       smallint      NOT NULL,
    DiaPendente  date,
    Origem       smallint,
    PRIMARY KEY (CodPessoa, Competencia, Indice)
);
