/*
   SALAO - base schema of the main database.

   This is the state the upgrade steps in modAtuaDB.mSubAtualizaDBSalao expect to find
   before they run (stored version "000000"): the columns, tables, procedures, functions and
   triggers that those steps add are NOT created here; they are created by the steps at
   application start. The only exception is the step that runs right after step 100196
   (HICDCARGO, HICDFUNC.SeqRegCar, AgeCliente.FlaComanda, SegAtivCab 2015/2045/2095 and the
   column and index changes that go with it): its end state is built here, so its
   statements find their work done.

   Batches are separated by lines holding only GO.
*/

/* ------------------------------------------------------------------
   System tables: parameters, control, log, security
   ------------------------------------------------------------------ */

CREATE TABLE SysParametro (
    Parametro   varchar(50)  NOT NULL,
    Valor       varchar(255) NULL,
    Descricao   varchar(255) NULL,
    CONSTRAINT PK_SysParametro PRIMARY KEY (Parametro)
)
GO

/* One row per connection (SPID): the identity last written by GravaControle. No IDENTITY
   column here, so @@IDENTITY survives GravaControle. */
CREATE TABLE SysControle (
    SPID        int NOT NULL,
    Identidade  int NULL,
    CONSTRAINT PK_SysControle PRIMARY KEY (SPID)
)
GO

CREATE TABLE LogOperacao (
    Data        datetime      NULL,
    CodTab      varchar(50)   NULL,
    CodOpr      varchar(5)    NULL,
    IdeUsu      varchar(40)   NULL,
    Descricao   varchar(1000) NULL,
    CodDoc      varchar(20)   NULL,
    SeqReg      int           NULL,
    MachineName varchar(50)   NULL
)
GO

CREATE TABLE SysEmpresa (
    SeqReg      int NOT NULL,
    NomEmp      varchar(40)  NULL,
    RazSoc      varchar(100) NULL,
    DocCGC      varchar(14)  NULL,
    InsMun      varchar(20)  NULL,
    EndLog      varchar(10)  NULL,
    EndNom      varchar(40)  NULL,
    EndNum      varchar(5)   NULL,
    EndCpl      varchar(20)  NULL,
    EndBai      varchar(20)  NULL,
    EndCid      varchar(20)  NULL,
    EndUFE      varchar(2)   NULL,
    EndCEP      varchar(8)   NULL,
    EMail       varchar(255) NULL,
    CodSerNFE   varchar(10)  NULL,
    AliISS      money        NULL,
    ISSRetido   char(1)      NULL,
    SerRPS      varchar(5)   NULL,
    CONSTRAINT PK_SysEmpresa PRIMARY KEY (SeqReg)
)
GO

/* Rights: activities (SegAtivCab) and the activities given to each staff member per salon
   (SegHabilCab). CodHie is added by step 100217. */
CREATE TABLE SegAtivCab (
    SeqReg      int NOT NULL,
    NomAtv      varchar(50) NULL,
    CodAtv      varchar(12) NULL,
    CONSTRAINT PK_SegAtivCab PRIMARY KEY (SeqReg)
)
GO

CREATE TABLE SegHabilCab (
    Salao       varchar(3) NOT NULL,
    CodUsu      varchar(3) NOT NULL,
    SeqSer      int        NOT NULL,
    CONSTRAINT PK_SegHabilCab PRIMARY KEY (Salao, CodUsu, SeqSer)
)
GO

CREATE TABLE SegAtividade (
    SeqReg      int NOT NULL,
    CodAtv      varchar(12) NULL,
    CONSTRAINT PK_SegAtividade PRIMARY KEY (SeqReg)
)
GO

CREATE TABLE SegHabilitacao (
    SeqUsu      int NOT NULL,
    SeqSer      int NOT NULL,
    CONSTRAINT PK_SegHabilitacao PRIMARY KEY (SeqUsu, SeqSer)
)
GO

/* ------------------------------------------------------------------
   Salon, staff, services
   ------------------------------------------------------------------ */

/* CODIGO is the salon code (gSalaoCorr); SALAO its name (widened by step 100208). */
CREATE TABLE HISALAO (
    CODIGO      varchar(3)  NOT NULL,
    SALAO       varchar(20) NULL,
    ABREV       varchar(10) NULL,
    CONSTRAINT PK_HISALAO PRIMARY KEY (CODIGO)
)
GO

CREATE TABLE HICADSUBSALAO (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    CodSubSalao varchar(3)  NULL,
    NomSubSalao varchar(40) NULL,
    CONSTRAINT PK_HICADSUBSALAO PRIMARY KEY (SeqReg)
)
GO

/* Staff. SENHA_CRYPT (step 100196), SeqSubEmp (100191), PerDesPro/PerDesSer (100201) and
   HabWeb (100227) are added by the upgrade steps. SeqRegCar, ABREV char(8) NOT NULL,
   SENHA char(8) and index NDX_ABREV are the end state of the step after 100196. */
CREATE TABLE HICDFUNC (
    SALAO       varchar(3)  NOT NULL,
    CODIGO      varchar(3)  NOT NULL,
    NOME        varchar(40) NULL,
    ABREV       char(8)     NOT NULL,
    SENHA       char(8)     NULL,
    FLAGPROF    char(1)     NULL,
    CodEquipe   varchar(3)  NULL,
    GRUPO       varchar(10) NULL,
    Cargo       varchar(20) NULL,
    COMISSAO    money       NULL,
    ComAss      money       NULL,
    QtdAte      int         NULL,
    SeqSubSal   int         NULL,
    SeqRegCar   int         NULL,
    CONSTRAINT PK_HICDFUNC PRIMARY KEY (SALAO, CODIGO)
)
GO
CREATE INDEX NDX_ABREV ON HICDFUNC (SALAO, ABREV)
GO

/* Former staff, read by the reports for names of people no longer in HICDFUNC. */
CREATE TABLE HICDFUNC_OLD (
    SALAO       varchar(3)  NOT NULL,
    CODIGO      varchar(3)  NOT NULL,
    NOME        varchar(40) NULL,
    CONSTRAINT PK_HICDFUNC_OLD PRIMARY KEY (SALAO, CODIGO)
)
GO

/* Job titles: the end state of the step after 100196 (see the top). */
CREATE TABLE HICDCARGO (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    NomCar      varchar(20) NULL,
    CodOrd      int NULL,
    CONSTRAINT PK_HICDCARGO PRIMARY KEY (SeqReg)
)
GO

/* Service groups. CodSerNFE and AliISS are added by step 100188. */
CREATE TABLE TabGrpElradex (
    CodGrp      char(4)     NULL,
    CodPrd      char(4)     NULL,
    DesGrp      varchar(40) NULL,
    CodSeq      int         NULL,
    SeqHis      int         NULL
)
GO
CREATE INDEX CODGRP ON TabGrpElradex (CODGRP)
GO

/* Services. */
CREATE TABLE HICADSRV (
    CODIGO      varchar(10) NOT NULL,
    CodGrp      char(4)     NULL,
    RESUMIDO    varchar(20) NULL,
    ESPECIFICA  varchar(60) NULL,
    FAMILIA     varchar(20) NULL,
    PRECO       money       NULL,
    VlrMin      money       NULL,
    VlrMax      money       NULL,
    VlrEstac    money       NULL,
    FlaPacote   int         NULL,
    CONSTRAINT PK_HICADSRV PRIMARY KEY (CODIGO)
)
GO
CREATE INDEX CODGRP ON HICADSRV (CODGRP)
GO

/* Services that make up a package (COD_PAC is the package service). */
CREATE TABLE HICADSRVPAC (
    COD_PAC     varchar(10) NOT NULL,
    SERV        varchar(10) NOT NULL,
    QTDE        int         NULL,
    VALOR_TOT   money       NULL,
    CONSTRAINT PK_HICADSRVPAC PRIMARY KEY (COD_PAC, SERV)
)
GO

/* Commission rate of a staff member per service group (CodPrd = first two characters of
   the service code). */
CREATE TABLE HIFUNSER (
    Salao       varchar(3)  NOT NULL,
    Codigo      varchar(3)  NOT NULL,
    CodPrd      char(4)     NOT NULL,
    CodGrp      char(4)     NULL,
    COMISSAO    money       NULL,
    FlaPacote   int         NULL,
    CONSTRAINT PK_HIFUNCSER PRIMARY KEY (Salao, Codigo, CodPrd)
)
GO

/* Order of service groups per professional. */
CREATE TABLE StOrdSrv (
    SALAO       varchar(3) NULL,
    CODFUNC     varchar(3) NULL,
    CODIGO      varchar(10) NULL,
    CodGrp      char(4)    NULL,
    OrderNum    int        NULL
)
GO

/* Parking price table. */
CREATE TABLE HIESTAC (
    HORA        varchar(5) NOT NULL,
    VALOR       money      NULL,
    CONSTRAINT PK_HIESTAC PRIMARY KEY (HORA)
)
GO

/* ------------------------------------------------------------------
   Clients, suppliers, lookups
   ------------------------------------------------------------------ */

/* TEL_CEL and COD_CLI_REF are added by step 100195. */
CREATE TABLE StCliente (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    CodCli      varchar(8)   NULL,
    SALAO       varchar(3)   NULL,
    NomCli      varchar(60)  NULL,
    CodCgcCpf   varchar(14)  NULL,
    FlaProv     int          NULL,
    EndUF       varchar(2)   NULL,
    EndCid      varchar(40)  NULL,
    EndBai      varchar(40)  NULL,
    EndLog      varchar(10)  NULL,
    EndNom      varchar(60)  NULL,
    EndNum      varchar(10)  NULL,
    EndCEP      varchar(8)   NULL,
    NumTel      varchar(50)  NULL,
    TEL_COM     varchar(50)  NULL,
    PROFISSAO   varchar(40)  NULL,
    PROFISSION  varchar(3)   NULL,
    EMail       varchar(100) NULL,
    FlaEMailYes int          NULL,
    DtaEdt      datetime     NULL,
    DtaAdt      datetime     NULL,
    DtaNasc     datetime     NULL,
    DT_CORTE    datetime     NULL,
    FlaTipo1    int          NULL,
    FlaTipo2    int          NULL,
    SeqPre      int          NULL,
    OBS         varchar(1000) NULL,
    CONSTRAINT PK_StCliente PRIMARY KEY (SeqReg)
)
GO
CREATE INDEX NDX_CODCLI ON StCliente (CodCli)
GO

/* Telephone index of the clients (agenda). */
CREATE TABLE AgeTel (
    NumDDD      varchar(4)  NOT NULL,
    NumTel      varchar(10) NOT NULL,
    CodCli      varchar(8)  NOT NULL,
    CONSTRAINT PK_AgeTel PRIMARY KEY NONCLUSTERED (NumDDD, NumTel, CodCli)
)
GO
CREATE INDEX NDX_NUMTEL ON AgeTel (NumDDD, NumTel)
GO
CREATE INDEX NDX_NUMTEL2 ON AgeTel (NumTel)
GO

/* Lookup lists for the client types (NomCampo 'FlaTipo1' / 'FlaTipo2'). */
CREATE TABLE TabExtend (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    NomCampo    varchar(20) NULL,
    Descricao   varchar(40) NULL,
    CONSTRAINT PK_TabExtend PRIMARY KEY (SeqReg)
)
GO

CREATE TABLE StFornec (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    CodFor      varchar(10)  NULL,
    CodCgcCpf   varchar(14)  NULL,
    NomFor      varchar(60)  NULL,
    RazSoc      varchar(100) NULL,
    EndNom      varchar(60)  NULL,
    EndBai      varchar(40)  NULL,
    EndCid      varchar(40)  NULL,
    EndUF       varchar(2)   NULL,
    EndCEP      varchar(8)   NULL,
    NumTel      varchar(50)  NULL,
    NumFax      varchar(50)  NULL,
    CodInscEst  varchar(20)  NULL,
    Contato     varchar(40)  NULL,
    EMail       varchar(100) NULL,
    SeqHis      int          NULL,
    DtaEdt      datetime     NULL,
    DtaAdt      datetime     NULL,
    CONSTRAINT PK_StFornec PRIMARY KEY (SeqReg)
)
GO

CREATE TABLE SysHistorico (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    CodHis      varchar(10) NULL,
    DesHis      varchar(60) NULL,
    CONSTRAINT PK_SysHistorico PRIMARY KEY (SeqReg)
)
GO

CREATE TABLE SysBudget (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    CodBudget   varchar(10) NULL,
    DesBudget   varchar(60) NULL,
    CONSTRAINT PK_SysBudget PRIMARY KEY (SeqReg)
)
GO

CREATE TABLE SysClasFiscal (
    CodClas     varchar(10) NOT NULL,
    CodClasExt  varchar(20) NULL,
    CONSTRAINT PK_SysClasFiscal PRIMARY KEY (CodClas)
)
GO

/* Chart of accounts: SeqReg of the salon account is looked up by Codigo '00' + salon. */
CREATE TABLE SysContaContabil (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    Codigo      varchar(10) NULL,
    CONSTRAINT PK_SysContaContabil PRIMARY KEY (SeqReg)
)
GO

/* Sub-accounts (one per professional, for stock exits). */
CREATE TABLE SysSubContaContabil (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    SeqCta      int         NULL,
    CodSubCta   varchar(10) NULL,
    NomSubCta   varchar(40) NULL,
    CONSTRAINT PK_SysSubContaContabil PRIMARY KEY (SeqReg)
)
GO

/* ------------------------------------------------------------------
   Payment lookups: cards, bank accounts, price classes
   ------------------------------------------------------------------ */

/* Credit cards. */
CREATE TABLE TabCartao (
    CodCart     int NOT NULL,
    DesCart     varchar(30) NULL,
    TaxaAdm     money NULL,
    CONSTRAINT PK_TabCartao PRIMARY KEY (CodCart)
)
GO

/* Debit cards (mirrored into SysOpCartao with SeqReg = CodCart + 100 by the TabCartEleUpd
   trigger of step 100210). */
CREATE TABLE TabCartEle (
    CodCart     int NOT NULL,
    DesCart     varchar(30) NULL,
    TaxaAdm     money NULL,
    CONSTRAINT PK_TabCartEle PRIMARY KEY (CodCart)
)
GO

/* Card operators. SeqReg is written explicitly under IDENTITY_INSERT by TabCartEleUpd. */
CREATE TABLE SysOpCartao (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    CodCart     int NULL,
    DesCart     varchar(30) NULL,
    CodMoe      char(2) NULL,
    TxAdm       money NULL,
    TxAdmPre    money NULL,
    TipCobTx    int NULL,
    TipPrest    int NULL,
    CONSTRAINT PK_SysOpCartao PRIMARY KEY (SeqReg)
)
GO

/* Deposit account of a card per store account. */
CREATE TABLE SysOpCartDep (
    SeqCar      int NOT NULL,
    SeqCta      int NOT NULL,
    CodCtaDep   int NULL,
    CONSTRAINT PK_SysOpCartDep PRIMARY KEY (SeqCar, SeqCta)
)
GO

/* Instalments allowed per card (Tipo 'C' = credit card CodCart). */
CREATE TABLE TabParcela (
    Tipo        char(1) NOT NULL,
    Codigo      int NOT NULL,
    Qtde        int NOT NULL,
    CONSTRAINT PK_TabParcela PRIMARY KEY (Tipo, Codigo, Qtde)
)
GO

/* Bank accounts. */
CREATE TABLE FinCtaBanco (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    CodBanco    varchar(10) NULL,
    CodAge      varchar(10) NULL,
    CodCta      varchar(20) NULL,
    DesCta      varchar(40) NULL,
    FlaDesativo int NULL,
    CONSTRAINT PK_FinCtaBanco PRIMARY KEY (SeqReg)
)
GO

/* Price classes (client classes) and their factors. */
CREATE TABLE StTipPreco (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    NomPre      varchar(40) NULL,
    CodPre      varchar(10) NULL,
    CONSTRAINT PK_StTipPreco PRIMARY KEY (SeqReg)
)
GO

CREATE TABLE StPreco (
    SeqPre      int NOT NULL,
    CodPrd      varchar(20) NULL,
    CodFam      varchar(10) NULL,
    FatorMult   money NULL
)
GO

/* ------------------------------------------------------------------
   Products and stock
   ------------------------------------------------------------------ */

CREATE TABLE StFamilia (
    CodFam      varchar(10) NOT NULL,
    Descricao   varchar(40) NULL,
    CONSTRAINT PK_StFamilia PRIMARY KEY (CodFam)
)
GO

CREATE TABLE StClasse (
    CodClasse   varchar(10) NOT NULL,
    Descricao   varchar(40) NULL,
    CONSTRAINT PK_StClasse PRIMARY KEY (CodClasse)
)
GO

CREATE TABLE StCadPro (
    CodPrd          varchar(20)  NOT NULL,
    CodInt          varchar(20)  NULL,
    NovoCodigo      varchar(20)  NULL,
    CodRef          varchar(20)  NULL,
    CodEAN          varchar(20)  NULL,
    CodEANUn        varchar(20)  NULL,
    Descricao       varchar(60)  NULL,
    Descr_Det       varchar(255) NULL,
    Descr_Det2      varchar(255) NULL,
    Descr_Det3      varchar(255) NULL,
    Descr_Det4      varchar(255) NULL,
    CodFam          varchar(10)  NULL,
    CodClasse       varchar(10)  NULL,
    UN              varchar(4)   NULL,
    AliICMS         money        NULL,
    AliIPI          money        NULL,
    ClasFis         varchar(10)  NULL,
    SitTrib         varchar(3)   NULL,
    Preco_Comp      money        NULL,
    DtPreco_Comp    datetime     NULL,
    Preco_Vend      money        NULL,
    DtPreco_Vend    datetime     NULL,
    Preco_CompUS    money        NULL,
    DtPreco_CompUS  datetime     NULL,
    Preco_Func      money        NULL,
    CustoMedio      money        NULL,
    PesoUnit        money        NULL,
    QtdDec          int          NULL,
    DimAlt          money        NULL,
    DimLar          money        NULL,
    DimQtde         money        NULL,
    Local           varchar(20)  NULL,
    MargNeg         money        NULL,
    FlaServ         int          NULL,
    FlaLote         int          NULL,
    FlaDefeito      int          NULL,
    FlaInt          int          NULL,
    FlaIpiEnt       int          NULL,
    FlaIpiSai       int          NULL,
    FlaIcmEnt       int          NULL,
    FlaIcmSai       int          NULL,
    FlaNaoMov       int          NULL,
    FlaComPreco     int          NULL,
    FlaCompLock     int          NULL,
    SeqFor          int          NULL,
    SeqHis          int          NULL,
    SeqHisCpa       int          NULL,
    SeqBdg          int          NULL,
    SeqBdgCpa       int          NULL,
    Param01 varchar(40) NULL, Param02 varchar(40) NULL, Param03 varchar(40) NULL,
    Param04 varchar(40) NULL, Param05 varchar(40) NULL, Param06 varchar(40) NULL,
    Param07 varchar(40) NULL, Param08 varchar(40) NULL, Param09 varchar(40) NULL,
    Param10 varchar(40) NULL, Param11 varchar(40) NULL, Param12 varchar(40) NULL,
    Param13 varchar(40) NULL, Param14 varchar(40) NULL, Param15 varchar(40) NULL,
    Param16 varchar(40) NULL, Param17 varchar(40) NULL, Param18 varchar(40) NULL,
    Param19 varchar(40) NULL, Param20 varchar(40) NULL,
    DT_INC          datetime     NULL,
    DtaEdt          datetime     NULL,
    UserID          varchar(20)  NULL,
    UserIDAdd       varchar(20)  NULL,
    CONSTRAINT PK_StCadPro PRIMARY KEY (CodPrd)
)
GO

/* Stock quantity per company, store, product and variant. */
CREATE TABLE StTabQtde (
    SeqEmp      int NOT NULL,
    SeqLoj      int NOT NULL,
    CodPrd      varchar(20) NOT NULL,
    CodVar      varchar(3)  NOT NULL,
    CodFam      varchar(10) NULL,
    DesVar      varchar(40) NULL,
    Descricao   varchar(60) NULL,
    FlaDesativo int   NULL,
    Qtde        money NULL,
    QtdeMin     money NULL,
    QtdeMax     money NULL,
    QtdePedSai  money NULL,
    CONSTRAINT PK_StTabQtde PRIMARY KEY (SeqEmp, SeqLoj, CodPrd, CodVar)
)
GO

/* Stock movement items (written by GravaMovItemEstoque). */
CREATE TABLE StMovItem (
    TipMov      char(4)     NULL,
    SeqEmp      int         NULL,
    CodLoj      int         NULL,
    CodMov      int         NULL,
    CodMat      varchar(20) NULL,
    CodVar      varchar(3)  NULL,
    Data        datetime    NULL,
    Descricao   varchar(255) NULL,
    Qtde        money       NULL,
    UserName    varchar(40) NULL,
    DtaAdi      datetime    NULL
)
GO

/* Product exit documents (professional's use). */
CREATE TABLE StMovSaida (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    SeqEmp      int         NULL,
    CodLoj      int         NULL,
    CodMov      int         NULL,
    CodDoc      varchar(10) NULL,
    CodPed      varchar(10) NULL,
    TipMov      char(4)     NULL,
    SeqSubConta int         NULL,
    Solic       varchar(40) NULL,
    SeqLojOrig  int         NULL,
    SeqLojDest  int         NULL,
    Obs         varchar(255) NULL,
    FlaExporta  int         NULL,
    SeqAlt      int         NULL,
    DtaEnt      datetime    NULL,
    DtaEdt      datetime    NULL,
    DtaAdi      datetime    NULL,
    CONSTRAINT PK_StMovSaida PRIMARY KEY (SeqReg)
)
GO

/* Items of the exit documents. DtaEdt and UserIDEdt are added by step 100220. */
CREATE TABLE StMovItemSol (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    SeqEmp      int         NULL,
    CodLoj      int         NULL,
    CodMov      int         NULL,
    CodMovSeq   int         NULL,
    CodMat      varchar(20) NULL,
    CodMatSeq   int         NULL,
    CodVar      varchar(3)  NULL,
    VlrUnit     money       NULL,
    Qtde        money       NULL,
    VlrTotal    money       NULL,
    UserID      varchar(20) NULL,
    DtaAdi      datetime    NULL,
    SeqAlt      int         NULL,
    CONSTRAINT PK_StMovItemSol PRIMARY KEY (SeqReg)
)
GO

/* Products sold on a comanda (CodMov = HIMVCORP.SeqReg). The *_Add/_Alt/DtaCxa columns
   (100198) and *_Des columns (100201) are added by the upgrade steps. */
CREATE TABLE StMovItemDpi (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    TipMov      char(4)     NULL,
    SeqEmp      int         NULL,
    CodLoj      int         NULL,
    CodMov      int         NULL,
    SeqAlt      int         NULL,
    CodMat      varchar(20) NULL,
    CodVar      varchar(3)  NULL,
    Qtde        money       NULL,
    PerDesc     money       NULL,
    VlrUnit     money       NULL,
    VlrTotal    money       NULL,
    VlrSemDesc  money       NULL,
    UserIDDesc  varchar(20) NULL,
    CONSTRAINT PK_StMovItemDpi PRIMARY KEY (SeqReg)
)
GO

/* Accounting postings (written by GravaMovItem from the HIMVCORPUpd trigger). */
CREATE TABLE SysMovItem (
    TipMov      char(4)      NOT NULL,
    CodMov      int          NOT NULL,
    TipDoc      char(4)      NULL,
    CodDoc      varchar(10)  NULL,
    Descricao   varchar(255) NULL,
    DtaOpr      datetime     NULL,
    CodMoe      char(2)      NULL,
    ValorMoe    money        NULL,
    CodEmpCR    int          NULL,
    TipCtaCR    char(2)      NULL,
    CodGrpCR    char(2)      NULL,
    CodCtaCR    int          NULL,
    CodEmpDB    int          NULL,
    TipCtaDB    char(2)      NULL,
    CodGrpDB    char(2)      NULL,
    CodCtaDB    int          NULL,
    CONSTRAINT PK_SysMovItem PRIMARY KEY (TipMov, CodMov)
)
GO

/* ------------------------------------------------------------------
   Financial tables touched by the HIMVCORPUpd trigger and card triggers
   ------------------------------------------------------------------ */

CREATE TABLE FinMovFinanceiro (
    CodGrpCta     char(2)      NULL,
    CodCta        int          NULL,
    TipMov        char(4)      NULL,
    CodMov        int          NULL,
    TipDoc        char(4)      NULL,
    Observacao    varchar(255) NULL,
    DtaOpr        datetime     NULL,
    DtaEfet       datetime     NULL,
    FlaConciliado int          NULL,
    FlaSistema    int          NULL,
    FlaDC         char(1)      NULL,
    VlrTotal      money        NULL
)
GO

CREATE TABLE FinOprRecibo (
    CodLoj      int         NOT NULL,
    CodRec      varchar(12) NOT NULL
)
GO

CREATE TABLE FinOprRecCheque (
    CodLoj      int         NOT NULL,
    CodRec      varchar(12) NOT NULL
)
GO

CREATE TABLE FinOprRecCV (
    CodCart     int NULL
)
GO

/* ------------------------------------------------------------------
   Comandas (HIMV*) and agenda (Age*)
   ------------------------------------------------------------------ */

/* Comanda header. SeqReg is read by the HIMVCORPUpd trigger (Inserted.SeqReg).
   VlrPagDeposito, MultVlrPagDeposito, CodCtaDep (100189) and the *_Add/_Alt/DtaCxa
   columns (100197) are added by the upgrade steps. */
CREATE TABLE HIMVCORP (
    SeqReg            int IDENTITY(1,1) NOT NULL,
    SALAO             varchar(3)   NOT NULL,
    CODIGO            varchar(10)  NOT NULL,
    DATA              datetime     NULL,
    DT_INCL           datetime     NULL,
    HOR_ENT           varchar(5)   NULL,
    HOR_SAI           varchar(5)   NULL,
    HOR_CHEIA         varchar(2)   NULL,
    PERIODO           char(1)      NULL,
    COD_CLI           varchar(8)   NULL,
    COD_CLI_PEN       varchar(8)   NULL,
    NOME_CLIEN        varchar(60)  NULL,
    FlaTipo1          int          NULL,
    FlaTipo2          int          NULL,
    OBS               varchar(1000) NULL,
    CH_OBS            varchar(255) NULL,
    CH_NOME           varchar(40)  NULL,
    CH_CHEQUE         money        NULL,
    CH_DINHEIRO       money        NULL,
    DT_CHEQUE         datetime     NULL,
    BANCO             varchar(10)  NULL,
    NO_CHEQUE         varchar(20)  NULL,
    SeqPre            int          NULL,
    CodFunVen         varchar(3)   NULL,
    FlaFechado        int          NULL,
    FlaPagMult        int          NULL,
    FlaChqEle         int          NULL,
    COD_PAG           varchar(10)  NULL,
    CodNF             varchar(12)  NULL,
    CodLoj            int          NULL,
    CodMov            int          NULL,
    SeqEmp            int          NULL,
    TipMov            char(4)      NULL,
    ESTAC             varchar(5)   NULL,
    MOEDA             char(1)      NULL,
    DOLAR             money        NULL,
    QtdPrest          int          NULL,
    CodOpeCard        int          NULL,
    CodOpeChqEle      int          NULL,
    DescItem          money        NULL,
    VLDESC            money        NULL,
    VLESTAC           money        NULL,
    VLPRODUTO         money        NULL,
    VLTOTAL           money        NULL,
    SUBTOTAL          money        NULL,
    VLPAGO            money        NULL,
    VLTROCO           money        NULL,
    VLGORJETA         money        NULL,
    VlrPendente       money        NULL,
    VlrPreVenda       money        NULL,
    VlrTotal          money        NULL,
    VlrPagCash        money        NULL,
    VlrPagCheq        money        NULL,
    VlrPagCheqTEF     money        NULL,
    VlrPagCard        money        NULL,
    VlrPagCardDeb     money        NULL,
    VlrPagDolr        money        NULL,
    VlrPagPend        money        NULL,
    VlrPagPreVenda    money        NULL,
    MultVlEstac       money        NULL,
    MultVlPend        money        NULL,
    MultVlProduto     money        NULL,
    MultVlServ        money        NULL,
    MultVlTotal       money        NULL,
    MultVlrPagCash    money        NULL,
    MultVlrPagCheq    money        NULL,
    MultVlrPagCheqTEF money        NULL,
    MultVlrPagCard    money        NULL,
    MultVlrPagCardDeb money        NULL,
    MultVlrPagDolr    money        NULL,
    MultVlrPagPend    money        NULL,
    MultVlrPagTotal   money        NULL,
    MultVlrSubTotal   money        NULL,
    TEFNomeRede       varchar(40)  NULL,
    TEFNSU            varchar(20)  NULL,
    TEFDtaTran        varchar(10)  NULL,
    TEFHraTran        varchar(10)  NULL,
    CodUsuCxa         varchar(3)   NULL,
    NomUsuCxa         varchar(20)  NULL,
    CONSTRAINT PK_HIMVCORP PRIMARY KEY (SALAO, CODIGO)
)
GO
CREATE UNIQUE INDEX NDX_HIMVCORP_SEQREG ON HIMVCORP (SeqReg)
GO

/* Service items of a comanda. NomUsuCxa_Des, CodUsuCxa_Des and VALOR_DESC are added by
   step 100201. CODAJU '999' = several assistants (see HIMVCOMISS). */
CREATE TABLE HIMVITEM (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    SALAO       varchar(3)  NOT NULL,
    CODIGO      varchar(10) NOT NULL,
    SERV        varchar(10) NOT NULL,
    ITEM        varchar(2)  NULL,
    DATA        datetime    NULL,
    CODFUNC     varchar(3)  NULL,
    CODAJU      varchar(3)  NULL,
    VALOR       money       NULL,
    [DESC]      money       NULL,
    VALOR_TOT   money       NULL,
    VlrDesEstac money       NULL,
    QtdPre      int         NULL,
    IDEUSU      varchar(20) NULL,
    DtaAdt      datetime    NULL,
    CONSTRAINT PK_HIMVITEM PRIMARY KEY (SeqReg)
)
GO
CREATE INDEX NDX_HIMVITEM ON HIMVITEM (SALAO, CODIGO, SERV)
GO

/* Prepaid package services of a client: one row per service unit (SEQ); CODBAI/DtaBai
   mark the comanda that used it. */
CREATE TABLE HIMVITEMPRE (
    SALAO       varchar(3)  NOT NULL,
    CODIGO      varchar(10) NOT NULL,
    COD_PAC     varchar(10) NOT NULL,
    SERV        varchar(10) NOT NULL,
    SEQ         int         NOT NULL,
    COD_CLI     varchar(8)  NULL,
    VALOR       money       NULL,
    [DESC]      money       NULL,
    VALOR_TOT   money       NULL,
    CODBAI      varchar(10) NULL,
    DtaBai      datetime    NULL
)
GO

/* Commission split of an item among professionals / assistants. */
CREATE TABLE HIMVCOMISS (
    SALAO       varchar(3)  NOT NULL,
    CODIGO      varchar(10) NOT NULL,
    SERV        varchar(10) NOT NULL,
    DATA        datetime    NULL,
    CODFUNC     varchar(3)  NULL,
    CODAJU      varchar(3)  NULL,
    COMISSAO    money       NULL,
    PerServ     money       NULL
)
GO

/* Payments of a comanda (TIPO CASH, CHEQ, CCRE, CDEB, DEP, DOLA, PEND). The audit columns
   are added by step 100197. */
CREATE TABLE HIMVPAGT (
    SALAO       varchar(3)  NOT NULL,
    CODIGO      varchar(10) NOT NULL,
    TIPO        char(4)     NOT NULL,
    PARC        int         NULL,
    DATA        datetime    NULL,
    DATAREC     datetime    NULL,
    VALOR       money       NULL,
    ValorMult   money       NULL,
    BANCO       varchar(10) NULL,
    CHEQUE      varchar(20) NULL,
    CodCart     int         NULL,
    CodCli      varchar(8)  NULL,
    CodDocPag   varchar(10) NULL,
    COD_PAG     varchar(10) NULL
)
GO
CREATE INDEX NDX_HIMVPAGT ON HIMVPAGT (SALAO, CODIGO)
GO

/* Card payments of a comanda. The audit columns are added by step 100197. */
CREATE TABLE HIMVCART (
    SALAO       varchar(3)  NOT NULL,
    CODIGO      varchar(10) NOT NULL,
    CodSeq      int         NOT NULL,
    FlaTipo     int         NULL,
    DATA        datetime    NULL,
    CodOpeCard  int         NULL,
    QtdPrest    int         NULL,
    VlrPagCard  money       NULL
)
GO

/* Tips of a comanda per professional. The audit columns are added by step 100197. */
CREATE TABLE HICaixinha (
    SALAO       varchar(3)  NOT NULL,
    CODIGO      varchar(10) NOT NULL,
    CODFUNC     varchar(3)  NOT NULL,
    VALOR       money       NULL,
    FlaImp      char(1)     NULL
)
GO

/* Invoice header (status shown on the comanda). */
CREATE TABLE HINFCORP (
    SALAO       varchar(3)  NOT NULL,
    CODIGO      varchar(10) NOT NULL,
    CodNF       varchar(12) NOT NULL,
    FlaStatus   varchar(2)  NULL,
    CONSTRAINT PK_HINFCORP PRIMARY KEY (SALAO, CODIGO, CodNF)
)
GO

/* Change logs of comandas and items. */
CREATE TABLE LGMVCORP (
    SALAO       varchar(3)  NULL,
    CODIGO      varchar(10) NULL,
    DATA        datetime    NULL,
    DataLog     varchar(14) NULL,
    VALOR       money       NULL,
    VALORDESC   money       NULL
)
GO

CREATE TABLE LGMVITEM (
    SALAO       varchar(3)  NULL,
    CODIGO      varchar(10) NULL,
    SERV        varchar(10) NULL,
    CODAJU      varchar(3)  NULL,
    CodUsu      varchar(3)  NULL,
    DataLog     varchar(14) NULL,
    MOVTO       varchar(10) NULL,
    VALOR       money       NULL,
    VALOR_TOT   money       NULL
)
GO

/* Appointments. FlaComanda is the end state of the step after 100196; the audit
   columns (100197) and Duracao (100206) are added by the upgrade steps, and step 100205
   narrows NumTel to char(10). */
CREATE TABLE AgeCliente (
    SeqReg      int IDENTITY(1,1) NOT NULL,
    SALAO       varchar(3)  NULL,
    DATA        datetime    NULL,
    HORA        varchar(4)  NULL,
    CodProf     varchar(3)  NULL,
    CodCli      varchar(8)  NULL,
    NomCli      varchar(60) NULL,
    NumDDD      varchar(4)  NULL,
    NumTel      varchar(10) NULL,
    FlaSemPref  int         NULL,
    FlaEncaixe  int         NULL,
    FlaAberto   int         NULL,
    FlaExporta  int         NULL,
    FlaComanda  int         NULL,
    CodElradex  varchar(10) NULL,
    OBS         varchar(255) NULL,
    CodSeq      varchar(20) NULL,
    CONSTRAINT PK_AgeCliente PRIMARY KEY (SeqReg)
)
GO

/* Working hours per weekday (CodProf '000' = the salon itself). */
CREATE TABLE AgeHoras (
    Salao       varchar(3) NOT NULL,
    CodProf     varchar(3) NOT NULL,
    WeekDay     int        NOT NULL,
    HorIni      int        NOT NULL,
    HorFim      int        NULL,
    FlaNaoTrab  int        NULL,
    CONSTRAINT PK_AgeHoras PRIMARY KEY (Salao, CodProf, WeekDay, HorIni)
)
GO

/* Days off (FlaTrab 0) and special hours (FlaTrab 1). SeqReg is added by step 100207. */
CREATE TABLE AgeFolga (
    Salao       varchar(3)  NULL,
    CodProf     varchar(3)  NULL,
    Data        datetime    NULL,
    FlaTrab     int         NULL,
    Motivo      varchar(60) NULL,
    HorIni      int         NULL,
    HorFim      int         NULL
)
GO

/* ------------------------------------------------------------------
   Procedures and functions the code calls that no upgrade step creates
   ------------------------------------------------------------------ */

/* Records @Identidade as the last identity of this connection (the SysControle row of
   @@SPID, read back by the callers); SysControle has no IDENTITY column, so @@IDENTITY is
   left as it was. */
CREATE PROCEDURE GravaControle
   @Identidade int
AS
IF EXISTS (SELECT * FROM SysControle WHERE SPID = @@SPID)
   UPDATE SysControle SET Identidade = @Identidade WHERE SPID = @@SPID
ELSE
   INSERT INTO SysControle (SPID, Identidade) VALUES (@@SPID, @Identidade)
GO

/* Returns in @Retorno the number @Codigo left-padded with zeros to @Digitos characters
   (12, 8 -> '00000012'). */
CREATE PROCEDURE PreencheZero
   @Codigo  int,
   @Digitos int,
   @Retorno varchar(20) OUTPUT
AS
SELECT @Retorno = RIGHT(REPLICATE('0', @Digitos) + LTRIM(RTRIM(CONVERT(varchar(20), @Codigo))), @Digitos)
GO

/* Returns @Valor left-padded with zeros to @Digitos characters (900, 4 -> '0900');
   NULL gives NULL. */
CREATE FUNCTION dbo.gFunPreencheZero (@Valor int, @Digitos int)
RETURNS varchar(20)
AS
BEGIN
   RETURN RIGHT(REPLICATE('0', @Digitos) + LTRIM(RTRIM(CONVERT(varchar(20), @Valor))), @Digitos)
END
GO

/* Posts one accounting item for a movement (called by the HIMVCORPUpd trigger): replaces
   the SysMovItem row of the same TipMov and CodMov. */
CREATE PROCEDURE GravaMovItem
   @TipMov    char(4),
   @CodMov    int,
   @TipDoc    char(4),
   @CodDoc    char(10),
   @Descricao varchar(255),
   @DtaOpr    datetime,
   @CodMoe    char(2),
   @ValorMoe  money,
   @CodEmpCR  int,
   @TipCtaCR  char(2),
   @CodGrpCR  char(2),
   @CodCtaCR  int,
   @CodEmpDB  int,
   @TipCtaDB  char(2),
   @CodGrpDB  char(2),
   @CodCtaDB  int
AS
DELETE FROM SysMovItem WHERE TipMov = @TipMov AND CodMov = @CodMov
INSERT INTO SysMovItem
   (TipMov, CodMov, TipDoc, CodDoc, Descricao, DtaOpr, CodMoe, ValorMoe,
    CodEmpCR, TipCtaCR, CodGrpCR, CodCtaCR, CodEmpDB, TipCtaDB, CodGrpDB, CodCtaDB)
VALUES
   (@TipMov, @CodMov, @TipDoc, @CodDoc, @Descricao, @DtaOpr, @CodMoe, @ValorMoe,
    @CodEmpCR, @TipCtaCR, @CodGrpCR, @CodCtaCR, @CodEmpDB, @TipCtaDB, @CodGrpDB, @CodCtaDB)
GO

/* Records a stock movement (StMovItem, e.g. TipMov 'SINI' for a product's initial stock)
   and adds @Qtde to the product's stock row in StTabQtde (creating the row if missing). */
CREATE PROCEDURE GravaMovItemEstoque
   @TipMov    char(4),
   @SeqEmp    int,
   @CodLoj    int,
   @CodMov    int,
   @CodMat    varchar(20),
   @CodVar    varchar(3),
   @Data      datetime,
   @Descricao varchar(255),
   @Qtde      money,
   @UserName  varchar(40) = NULL
AS
INSERT INTO StMovItem (TipMov, SeqEmp, CodLoj, CodMov, CodMat, CodVar, Data, Descricao, Qtde, UserName, DtaAdi)
VALUES (@TipMov, @SeqEmp, @CodLoj, @CodMov, @CodMat, @CodVar, @Data, @Descricao, @Qtde, @UserName, GETDATE())
IF EXISTS (SELECT * FROM StTabQtde WHERE SeqEmp = @SeqEmp AND SeqLoj = @CodLoj AND CodPrd = @CodMat AND CodVar = @CodVar)
   UPDATE StTabQtde SET Qtde = COALESCE(Qtde, 0) + @Qtde
   WHERE SeqEmp = @SeqEmp AND SeqLoj = @CodLoj AND CodPrd = @CodMat AND CodVar = @CodVar
ELSE
   INSERT INTO StTabQtde (SeqEmp, SeqLoj, CodPrd, CodVar, FlaDesativo, Qtde)
   VALUES (@SeqEmp, @CodLoj, @CodMat, @CodVar, 0, @Qtde)
GO

/* Spreads one paid amount (@VlrPago of payment @Tipo/@Parc) over the HIMVPAGT rows of the
   comandas paid together with @CodDemOrig (HIMVCORP.COD_PAG = @CodDemOrig): each gets
   ROUND(@VlrPago * its VLTOTAL / @VlrTotPago, 2) and the origin's own row (COD_PAG NULL)
   the remainder, as RateiaPagto does for the comanda totals. */
CREATE PROCEDURE RateiaPagtoParc
   @CodDemOrig char(10),
   @CodSalOrig char(3),
   @Tipo       char(4),
   @Parc       int,
   @VlrPago    money,
   @VlrTotPago money
AS
DECLARE
   @CODIGO     char(10),
   @VlrParcela money,
   @VlrSoma    money
SELECT @VlrSoma = 0
DECLARE CurRateiaParc CURSOR FOR
   SELECT CODIGO FROM HIMVCORP
   WHERE COD_PAG = @CodDemOrig AND SALAO = @CodSalOrig AND CODIGO <> @CodDemOrig
OPEN CurRateiaParc
FETCH NEXT FROM CurRateiaParc INTO @CODIGO
WHILE (@@FETCH_STATUS <> -1)
   BEGIN
   SELECT @VlrParcela = 0
   IF COALESCE(@VlrTotPago, 0) <> 0
      SELECT @VlrParcela = ROUND(COALESCE(@VlrPago, 0) * COALESCE(VLTOTAL, 0) / @VlrTotPago, 2)
      FROM HIMVCORP
      WHERE SALAO = @CodSalOrig AND CODIGO = @CODIGO
   UPDATE HIMVPAGT SET VALOR = @VlrParcela
   WHERE SALAO = @CodSalOrig AND CODIGO = @CODIGO AND TIPO = @Tipo AND PARC = @Parc AND
         COD_PAG = @CodDemOrig
   SELECT @VlrSoma = @VlrSoma + @VlrParcela
   FETCH NEXT FROM CurRateiaParc INTO @CODIGO
   END
CLOSE CurRateiaParc
DEALLOCATE CurRateiaParc
UPDATE HIMVPAGT SET VALOR = COALESCE(@VlrPago, 0) - @VlrSoma
WHERE SALAO = @CodSalOrig AND CODIGO = @CodDemOrig AND TIPO = @Tipo AND PARC = @Parc AND
      COD_PAG IS NULL
GO

/* Fills ##ApuraTotalServAju and ##ApuraTotalPrazoServAju for the assistant commission
   reports, as CriaComissao does for the professionals: one row per assistant, salon,
   comanda and service, the assistant being HIMVITEM.CODAJU or, for CODAJU '999', each
   HIMVCOMISS.CODAJU with its PerServ share; the rate is the assistant's HICDFUNC.ComAss.
   @CodAju (or @CodFunc, as some callers name it) '000' and @Salao '99' select all. */
CREATE PROCEDURE CriaComissaoAju
   @DtaIni   smalldatetime,
   @DtaFim   smalldatetime,
   @Salao    char(2),
   @CodAju   char(3) = '000',
   @CodFunc  char(3) = '000'
AS
IF COALESCE(@CodAju, '000') = '000'
   SELECT @CodAju = COALESCE(@CodFunc, '000')
IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '##ApuraBaseAju' )
   DROP TABLE ##ApuraBaseAju
IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '##ApuraTotalServAju' )
   DROP TABLE ##ApuraTotalServAju
IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '##ApuraTotalPrazoServAju' )
   DROP TABLE ##ApuraTotalPrazoServAju

/* Base of each item per assistant: VALOR_TOT less the parking deduction, times the share. */
SELECT
   COALESCE(HIMVCOMISS.CODAJU, HIMVITEM.CODAJU) AS CodAju,
   HIMVITEM.CODFUNC AS CodPro,
   HIMVITEM.SALAO AS Salao,
   HIMVITEM.CODIGO AS Codigo,
   HIMVITEM.SERV AS Serv,
   HIMVITEM.DATA AS Data,
   COALESCE(HIMVITEM.VlrDesEstac, 0) AS VlrDesEstac,
   (COALESCE(HIMVITEM.VALOR_TOT, 0) -
      (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac
            WHEN COALESCE(HIMVITEM.VALOR_TOT, 0) = 0 THEN 0
            ELSE COALESCE(HICADSRV.VlrEstac, 0) END)) * COALESCE(HIMVCOMISS.PerServ, 1) AS VlrBase,
   COALESCE(HICDFUNC.ComAss, 0) AS PerCom
INTO ##ApuraBaseAju
FROM
   HIMVITEM
   LEFT JOIN HIMVCOMISS
      ON HIMVCOMISS.SALAO  = HIMVITEM.SALAO AND
         HIMVCOMISS.CODIGO = HIMVITEM.CODIGO AND
         HIMVCOMISS.SERV   = HIMVITEM.SERV AND
         HIMVITEM.CODAJU   = '999'
   LEFT JOIN HICDFUNC
      ON HICDFUNC.SALAO  = HIMVITEM.SALAO AND
         HICDFUNC.CODIGO = COALESCE(HIMVCOMISS.CODAJU, HIMVITEM.CODAJU)
   LEFT JOIN HICADSRV
      ON HICADSRV.CODIGO = HIMVITEM.SERV
WHERE
   COALESCE(HIMVCOMISS.CODAJU, HIMVITEM.CODAJU, '000') NOT IN ('', '000', '999') AND
   (HIMVITEM.SALAO = @Salao OR @Salao = '99') AND
   (COALESCE(HIMVCOMISS.CODAJU, HIMVITEM.CODAJU) = @CodAju OR @CodAju = '000')

/* Total and commission per assistant and service of the items in the period. */
SELECT
   CodAju,
   MAX(CodPro) AS CodPro,
   Salao,
   Codigo,
   Serv,
   1 AS QtdServ,
   SUM(VlrDesEstac) AS VlrDesEstac,
   MAX(PerCom) AS PerCom,
   SUM(VlrBase) AS VlrTot,
   SUM(ROUND(VlrBase * PerCom / 100, 2)) AS VlrTotCom
INTO ##ApuraTotalServAju
FROM ##ApuraBaseAju
WHERE Data >= @DtaIni AND Data <= @DtaFim
GROUP BY CodAju, Salao, Codigo, Serv

/* The same values split by how the comanda was paid (each payment's part of the item is the
   base times the payment VALOR over the comanda's VLPAGO), prepaid packages (Pre) and
   comandas with nothing paid (Rec), with the card fees of the commission. */
SELECT
   B.CodAju,
   B.Salao AS SALAO,
   B.Codigo AS CODIGO,
   B.Serv AS SERV,
   SUM(CASE WHEN HIMVPAGT.TIPO = 'CHEQ' AND CONVERT(char(6), HIMVPAGT.DATA, 112) < CONVERT(char(6), HIMVPAGT.DATAREC, 112)
            THEN ROUND(CASE WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN 0
                            ELSE B.VlrBase * COALESCE(HIMVPAGT.VALOR, 0) / HIMVCORP.VLPAGO END, 2)
            ELSE 0 END) AS VlrChq,
   SUM(CASE WHEN HIMVPAGT.TIPO = 'CCRE'
            THEN ROUND(CASE WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN 0
                            ELSE B.VlrBase * COALESCE(HIMVPAGT.VALOR, 0) / HIMVCORP.VLPAGO END, 2)
            ELSE 0 END) AS VlrCre,
   SUM(CASE WHEN HIMVPAGT.TIPO = 'CDEB'
            THEN ROUND(CASE WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN 0
                            ELSE B.VlrBase * COALESCE(HIMVPAGT.VALOR, 0) / HIMVCORP.VLPAGO END, 2)
            ELSE 0 END) AS VlrDeb,
   SUM(CASE WHEN HIMVPAGT.TIPO = 'PEND' AND COALESCE(HIMVPAGT.VALOR, 0) > 0
            THEN ROUND(CASE WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN 0
                            ELSE B.VlrBase * COALESCE(HIMVPAGT.VALOR, 0) / HIMVCORP.VLPAGO END, 2)
            ELSE 0 END) AS VlrPen,
   SUM(ROUND(CASE WHEN COALESCE(HIMVITEMPRE.VALOR_TOT, 0) <> 0 THEN B.VlrBase ELSE 0 END, 2)) AS VlrPre,
   SUM(ROUND(CASE WHEN COALESCE(HIMVITEMPRE.VALOR_TOT, 0) <> 0 THEN 0
                  WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN B.VlrBase
                  ELSE 0 END, 2)) AS VlrRec,
   SUM(CASE WHEN HIMVPAGT.TIPO = 'CHEQ' AND CONVERT(char(6), HIMVPAGT.DATA, 112) < CONVERT(char(6), HIMVPAGT.DATAREC, 112)
            THEN ROUND(CASE WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN 0
                            ELSE B.VlrBase * COALESCE(HIMVPAGT.VALOR, 0) / HIMVCORP.VLPAGO END * B.PerCom / 100, 2)
            ELSE 0 END) AS VlrChqCom,
   SUM(CASE WHEN HIMVPAGT.TIPO = 'CCRE'
            THEN ROUND(CASE WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN 0
                            ELSE B.VlrBase * COALESCE(HIMVPAGT.VALOR, 0) / HIMVCORP.VLPAGO END * B.PerCom / 100, 2)
            ELSE 0 END) AS VlrCreCom,
   SUM(CASE WHEN HIMVPAGT.TIPO = 'CDEB'
            THEN ROUND(CASE WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN 0
                            ELSE B.VlrBase * COALESCE(HIMVPAGT.VALOR, 0) / HIMVCORP.VLPAGO END * B.PerCom / 100, 2)
            ELSE 0 END) AS VlrDebCom,
   SUM(CASE WHEN HIMVPAGT.TIPO = 'PEND' AND COALESCE(HIMVPAGT.VALOR, 0) > 0
            THEN ROUND(CASE WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN 0
                            ELSE B.VlrBase * COALESCE(HIMVPAGT.VALOR, 0) / HIMVCORP.VLPAGO END * B.PerCom / 100, 2)
            ELSE 0 END) AS VlrPenCom,
   SUM(ROUND(CASE WHEN COALESCE(HIMVITEMPRE.VALOR_TOT, 0) <> 0 THEN B.VlrBase ELSE 0 END * B.PerCom / 100, 2)) AS VlrPreCom,
   SUM(ROUND(CASE WHEN COALESCE(HIMVITEMPRE.VALOR_TOT, 0) <> 0 THEN 0
                  WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN B.VlrBase
                  ELSE 0 END * B.PerCom / 100, 2)) AS VlrRecCom,
   SUM(CASE WHEN HIMVPAGT.TIPO = 'CCRE'
            THEN ROUND(CASE WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN 0
                            ELSE B.VlrBase * COALESCE(HIMVPAGT.VALOR, 0) / HIMVCORP.VLPAGO END, 2) * B.PerCom / 100
                 * COALESCE(TabCartao.TaxaAdm, 0) / 100
            ELSE 0 END) AS TxaCre,
   SUM(CASE WHEN HIMVPAGT.TIPO = 'CDEB'
            THEN ROUND(CASE WHEN COALESCE(HIMVCORP.VLPAGO, 0) = 0 THEN 0
                            ELSE B.VlrBase * COALESCE(HIMVPAGT.VALOR, 0) / HIMVCORP.VLPAGO END, 2) * B.PerCom / 100
                 * COALESCE(TabCartEle.TaxaAdm, 0) / 100
            ELSE 0 END) AS TxaDeb
INTO ##ApuraTotalPrazoServAju
FROM
   ##ApuraBaseAju B
   LEFT JOIN HIMVITEMPRE
      ON HIMVITEMPRE.SALAO  = B.Salao AND
         HIMVITEMPRE.CODBAI = B.Codigo AND
         HIMVITEMPRE.SERV   = B.Serv
   LEFT JOIN HIMVCORP
      ON HIMVCORP.SALAO  = B.Salao AND
         HIMVCORP.CODIGO = B.Codigo
   LEFT JOIN HIMVPAGT
      ON HIMVPAGT.SALAO  = B.Salao AND
         HIMVPAGT.CODIGO = B.Codigo
   LEFT JOIN TabCartao
      ON TabCartao.CodCart = HIMVPAGT.CodCart
   LEFT JOIN TabCartEle
      ON TabCartEle.CodCart = HIMVPAGT.CodCart
WHERE
   (B.Data >= @DtaIni AND B.Data <= @DtaFim) OR
   (HIMVPAGT.TIPO = 'PEND' AND HIMVPAGT.DATAREC IS NULL)
GROUP BY B.CodAju, B.Salao, B.Codigo, B.Serv

DROP TABLE ##ApuraBaseAju
GO

/* Mirrors each credit card (TabCartao) in SysOpCartao with SeqReg = CodCart, as the
   TabCartEleUpd trigger of step 100210 does for debit cards at CodCart + 100; the card
   screen then writes the card's TxAdmPre on that row. */
CREATE TRIGGER TabCartaoUpd ON TabCartao
FOR INSERT, UPDATE
AS
   SET IDENTITY_INSERT SysOpCartao ON
   INSERT INTO SysOpCartao (SeqReg, CodCart, DesCart, CodMoe, TxAdm, TipCobTx, TipPrest)
   SELECT CodCart, CodCart, DesCart, 'R', TaxaAdm, 1, 1
   FROM Inserted
   WHERE NOT EXISTS (SELECT * FROM SysOpCartao A WHERE A.SeqReg = Inserted.CodCart)
   SET IDENTITY_INSERT SysOpCartao OFF
   UPDATE SysOpCartao
   SET TxAdm = Inserted.TaxaAdm, DesCart = Inserted.DesCart
   FROM Inserted
   WHERE SysOpCartao.SeqReg = Inserted.CodCart
GO

/* Mirrors each staff member (HICDFUNC) in SysSubContaContabil as a sub-account of the salon's
   stock account (salon + 100, gCtaCtbEstoque) coded salon + '0' + code and named after him:
   the product-withdrawal screen lists these as requesters, and the withdrawals report shows
   their names. */
CREATE TRIGGER HICDFUNCSubCta ON HICDFUNC
FOR INSERT, UPDATE
AS
   INSERT INTO SysSubContaContabil (SeqCta, CodSubCta, NomSubCta)
   SELECT CAST(SALAO AS int) + 100, SALAO + '0' + CODIGO, NOME
   FROM Inserted
   WHERE NOT EXISTS (SELECT * FROM SysSubContaContabil A WHERE A.CodSubCta = Inserted.SALAO + '0' + Inserted.CODIGO)
   UPDATE SysSubContaContabil
   SET NomSubCta = Inserted.NOME
   FROM Inserted
   WHERE SysSubContaContabil.CodSubCta = Inserted.SALAO + '0' + Inserted.CODIGO
GO

/* Records a new exit document in this connection's SysControle row: the product-withdrawal
   screen inserts the day's header and reads it back through SysControle. */
CREATE TRIGGER StMovSaidaIns ON StMovSaida
FOR INSERT
AS
   DECLARE @SeqReg int
   SELECT @SeqReg = MAX(SeqReg) FROM Inserted
   EXEC GravaControle @Identidade = @SeqReg
GO

/* Change logs that the comanda conference report reads (LGMVCORP, LGMVITEM): the comanda's
   value when it is closed, and every item added, changed or deleted, stamped yyyyMMddHHmmss. */
CREATE TRIGGER HIMVCORPLog ON HIMVCORP
FOR UPDATE
AS
   INSERT INTO LGMVCORP (SALAO, CODIGO, DATA, DataLog, VALOR, VALORDESC)
   SELECT Inserted.SALAO, Inserted.CODIGO, Inserted.DATA,
          CONVERT(char(8), GETDATE(), 112) + REPLACE(CONVERT(char(8), GETDATE(), 108), ':', ''),
          Inserted.VLTOTAL, Inserted.VLDESC
   FROM Inserted
   JOIN Deleted ON Deleted.SALAO = Inserted.SALAO AND Deleted.CODIGO = Inserted.CODIGO
   WHERE COALESCE(Inserted.FlaFechado, 0) = 1 AND COALESCE(Deleted.FlaFechado, 0) <> 1
GO

CREATE TRIGGER HIMVITEMLog ON HIMVITEM
FOR INSERT, UPDATE, DELETE
AS
   DECLARE @DataLog varchar(14), @Movto varchar(10)
   SELECT @DataLog = CONVERT(char(8), GETDATE(), 112) + REPLACE(CONVERT(char(8), GETDATE(), 108), ':', '')
   SELECT @Movto = 'INC'
   IF EXISTS (SELECT * FROM Deleted) SELECT @Movto = 'ALT'
   INSERT INTO LGMVITEM (SALAO, CODIGO, SERV, CODAJU, CodUsu, DataLog, MOVTO, VALOR, VALOR_TOT)
   SELECT SALAO, CODIGO, SERV, CODAJU, CODFUNC, @DataLog, @Movto, VALOR, VALOR_TOT FROM Inserted
   IF NOT EXISTS (SELECT * FROM Inserted)
      INSERT INTO LGMVITEM (SALAO, CODIGO, SERV, CODAJU, CodUsu, DataLog, MOVTO, VALOR, VALOR_TOT)
      SELECT SALAO, CODIGO, SERV, CODAJU, CODFUNC, @DataLog, 'DEL', VALOR, VALOR_TOT FROM Deleted
GO

/* ------------------------------------------------------------------
   Rows the jobs read and nothing writes
   ------------------------------------------------------------------ */

/* The salon and the company. */
INSERT INTO HISALAO (CODIGO, SALAO, ABREV) VALUES ('01', 'Salao Principal', 'PRINCIPAL')
GO
INSERT INTO SysEmpresa (SeqReg, NomEmp, RazSoc, AliISS) VALUES (1, 'Salao Principal', 'Salao Principal', 0)
GO

/* Current salon (read at every session start). */
INSERT INTO SysParametro (Parametro, Valor) VALUES ('gSalaoCorr', '01')
GO

/* The salon's cash account ('00' + salon), read by the HIMVCORPUpd trigger. */
INSERT INTO SysContaContabil (Codigo) VALUES ('0001')
GO

/* The master user: ABREV 'MASTER' logs in as user id "MAS", which SEG_PegaHabSalao grants
   every right. The plain SENHA is encrypted into SENHA_CRYPT by step 100196. */
INSERT INTO HICDFUNC (SALAO, CODIGO, NOME, ABREV, SENHA, FLAGPROF, COMISSAO, ComAss, QtdAte)
VALUES ('01', '001', 'MASTER', 'MASTER', 'master', 'A', 0, 0, 4)
GO

/* Rights the code checks (SEG_PegaHabSalao). The SeqReg values are the ones step 100217
   places in its hierarchy. Rows that upgrade steps insert themselves (1006 CMDREC,
   1999 CONFIG, 2005 TABSAL, 2009 CAD, 2011 TABFOR) are left to those steps; 2015, 2045
   and 2095 belong to the step after 100196 and are inserted here (see the top). */
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (1000, 'Comanda', 'CMD')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (1001, '    Cancelamento', 'CMDCAN')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (1002, '    Desconto', 'CMDDSP')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2000, '   Tabelas', 'TAB')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2010, '   Cadastro de Cliente', 'TABCLI')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2015, '   Tabela Cargos', 'TABCAR')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2020, '   Funcionarios', 'TABFUN')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2021, '   Senha de Funcionarios', 'TABFUNSEN')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2022, '   Habilitacoes de Funcionarios', 'TABFUNHAB')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2030, '   Produtos', 'TABPRO')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2040, '   Tabela Grupos de Servicos', 'TABGRP')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2045, '   Tabela Familia Produto', 'TABFAM')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2050, '   Servicos', 'TABSER')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2060, '   Tabela Classe de Cliente', 'TABPRE')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2070, '   Tabela Estacionamento', 'TABEST')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2080, '   Tabela Cartao de Credito', 'TABCCC')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2090, '   Tabela Cartao de Debito', 'TABCCD')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (2095, '   Tabela Conta Corrente', 'TABCTA')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (4000, 'Fechamento', 'FEC')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (4010, '   Fechamento Diario', 'FECDIA')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (4011, '   Fechamento Diario Detalhado', 'FECDIADET')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (4020, '   Fechamento Profissional', 'FECPRO')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (4021, '   Fechamento Profissional Detalhado', 'FECPRODET')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (4022, '   Fechamento Profissional Pendente', 'FECPROPEN')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (4023, '   Fechamento Profissional Resumido', 'FECPRORES')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (4030, '   Fechamento Mensal', 'FECMES')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7000, 'Listagens', 'LIS')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7001, '   Lista Caixinha', 'LISCAX')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7002, '   Lista Cartao de Credito', 'LISCCC')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7003, '   Lista Cheques', 'LISCHQ')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7004, '   Lista Clientes Pendentes', 'LISCLIPEN')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7005, '   Lista Comandas', 'LISCMD')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7006, '   Lista Comissoes', 'LISCOM')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7007, '   Lista Conferencia', 'LISCONF')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7008, '   Estatisticas', 'LISESTAT')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7009, '   Lista Saida de Produtos', 'LISSAI')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7011, '   Lista Servicos', 'LISSER')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7012, '   Lista Servicos por Cliente', 'LISSERCLI')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7013, '   Lista Servicos por Profissional', 'LISSERPRO')
INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) VALUES (7014, '   Lista Vendas', 'LISVEN')
GO

/* The master user holds every right in the salon (including the ones the upgrade steps
   insert), so lists of users by right (e.g. cashiers with CMDREC) show him too. */
INSERT INTO SegHabilCab (Salao, CodUsu, SeqSer) SELECT '01', '001', SeqReg FROM SegAtivCab
GO
INSERT INTO SegHabilCab (Salao, CodUsu, SeqSer) VALUES ('01', '001', 1006)
INSERT INTO SegHabilCab (Salao, CodUsu, SeqSer) VALUES ('01', '001', 1999)
INSERT INTO SegHabilCab (Salao, CodUsu, SeqSer) VALUES ('01', '001', 2005)
INSERT INTO SegHabilCab (Salao, CodUsu, SeqSer) VALUES ('01', '001', 2009)
INSERT INTO SegHabilCab (Salao, CodUsu, SeqSer) VALUES ('01', '001', 2011)
GO

/* The "Normal" price class factor that the comanda and payment screens read. */
INSERT INTO StPreco (SeqPre, CodPrd, CodFam, FatorMult) VALUES (0, NULL, NULL, 1)
GO
