/*
   CEP - postal code database read by the address look-ups (MagCombo controls of the comanda
   screen through magcomboService: states, cities, districts, streets) and, cross-database
   as CEP..CEP_TIT, by magcomboService's ABREV job (street-type abbreviations).

   Keys: a city (CEP_LOC) is CHAVE_LOC within UF_LOC; a district (CEP_BAI) is CHAVE_BAI
   within UF_BAI and city CHVLOC_BAI; a street (CEP_LOG) points at its city (CHVLOCAL_LOG)
   and district (CHVBAI1_LOG).

   Batches are separated by lines holding only GO.
*/

/* States. */
CREATE TABLE CEP_UF (
    UF_UF       char(2)     NOT NULL,
    NOME_UF     varchar(72) NULL,
    CONSTRAINT PK_CEP_UF PRIMARY KEY (UF_UF)
)
GO

/* Cities. */
CREATE TABLE CEP_LOC (
    CHAVE_LOC   int         NOT NULL,
    UF_LOC      char(2)     NOT NULL,
    NOME_LOC    varchar(72) NULL,
    CEP8_LOC    char(8)     NULL,
    CONSTRAINT PK_CEP_LOC PRIMARY KEY (CHAVE_LOC)
)
GO
CREATE INDEX NDX_CEP_LOC_NOME ON CEP_LOC (UF_LOC, NOME_LOC)
GO

/* Districts. */
CREATE TABLE CEP_BAI (
    UF_BAI      char(2)     NOT NULL,
    CHVLOC_BAI  int         NOT NULL,
    CHAVE_BAI   int         NOT NULL,
    EXTENSO_BAI varchar(72) NULL,
    ABREV_BAI   varchar(36) NULL,
    CONSTRAINT PK_CEP_BAI PRIMARY KEY (UF_BAI, CHVLOC_BAI, CHAVE_BAI)
)
GO

/* Streets. */
CREATE TABLE CEP_LOG (
    UF_LOG       char(2)      NOT NULL,
    CHVLOCAL_LOG int          NOT NULL,
    CHVBAI1_LOG  int          NULL,
    NOME_LOG     varchar(100) NOT NULL,
    CEP8_LOG     char(8)      NOT NULL,
    CONSTRAINT PK_CEP_LOG PRIMARY KEY (CEP8_LOG, NOME_LOG)
)
GO
CREATE INDEX NDX_CEP_LOG_NOME ON CEP_LOG (UF_LOG, CHVLOCAL_LOG, NOME_LOG)
GO

/* Street types and their abbreviations. */
CREATE TABLE CEP_TIT (
    NOME_TIPO   varchar(72) NOT NULL,
    ABREV_TIPO  varchar(15) NULL,
    CONSTRAINT PK_CEP_TIT PRIMARY KEY (NOME_TIPO)
)
GO

/* A few rows so that every look-up returns something. */
INSERT INTO CEP_UF (UF_UF, NOME_UF) VALUES ('RJ', 'Rio de Janeiro')
INSERT INTO CEP_UF (UF_UF, NOME_UF) VALUES ('SP', 'Sao Paulo')
GO

INSERT INTO CEP_LOC (CHAVE_LOC, UF_LOC, NOME_LOC, CEP8_LOC) VALUES (1, 'SP', 'Sao Paulo', NULL)
INSERT INTO CEP_LOC (CHAVE_LOC, UF_LOC, NOME_LOC, CEP8_LOC) VALUES (2, 'SP', 'Campinas', NULL)
INSERT INTO CEP_LOC (CHAVE_LOC, UF_LOC, NOME_LOC, CEP8_LOC) VALUES (3, 'RJ', 'Rio de Janeiro', NULL)
GO

INSERT INTO CEP_BAI (UF_BAI, CHVLOC_BAI, CHAVE_BAI, EXTENSO_BAI, ABREV_BAI) VALUES ('SP', 1, 1, 'Bela Vista', 'Bela Vista')
INSERT INTO CEP_BAI (UF_BAI, CHVLOC_BAI, CHAVE_BAI, EXTENSO_BAI, ABREV_BAI) VALUES ('SP', 1, 2, 'Jardim Paulista', 'Jd Paulista')
INSERT INTO CEP_BAI (UF_BAI, CHVLOC_BAI, CHAVE_BAI, EXTENSO_BAI, ABREV_BAI) VALUES ('SP', 2, 1, 'Centro', 'Centro')
INSERT INTO CEP_BAI (UF_BAI, CHVLOC_BAI, CHAVE_BAI, EXTENSO_BAI, ABREV_BAI) VALUES ('RJ', 3, 1, 'Copacabana', 'Copacabana')
GO

INSERT INTO CEP_LOG (UF_LOG, CHVLOCAL_LOG, CHVBAI1_LOG, NOME_LOG, CEP8_LOG) VALUES ('SP', 1, 1, 'Avenida Paulista', '01310100')
INSERT INTO CEP_LOG (UF_LOG, CHVLOCAL_LOG, CHVBAI1_LOG, NOME_LOG, CEP8_LOG) VALUES ('SP', 1, 2, 'Rua Augusta', '01412000')
INSERT INTO CEP_LOG (UF_LOG, CHVLOCAL_LOG, CHVBAI1_LOG, NOME_LOG, CEP8_LOG) VALUES ('SP', 2, 1, 'Rua Barao de Jaguara', '13015000')
INSERT INTO CEP_LOG (UF_LOG, CHVLOCAL_LOG, CHVBAI1_LOG, NOME_LOG, CEP8_LOG) VALUES ('RJ', 3, 1, 'Avenida Atlantica', '22021000')
GO

INSERT INTO CEP_TIT (NOME_TIPO, ABREV_TIPO) VALUES ('Alameda', 'Al')
INSERT INTO CEP_TIT (NOME_TIPO, ABREV_TIPO) VALUES ('Avenida', 'Av')
INSERT INTO CEP_TIT (NOME_TIPO, ABREV_TIPO) VALUES ('Estrada', 'Est')
INSERT INTO CEP_TIT (NOME_TIPO, ABREV_TIPO) VALUES ('Praca', 'Pc')
INSERT INTO CEP_TIT (NOME_TIPO, ABREV_TIPO) VALUES ('Rua', 'R')
INSERT INTO CEP_TIT (NOME_TIPO, ABREV_TIPO) VALUES ('Travessa', 'Tv')
GO
