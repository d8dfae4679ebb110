' Brings a salon database forward through numbered upgrade steps and checks the machine licence
' held in the registry. mSubAtualizaDBSalao reads the stored parameter gVersaoDBSalao before each
' step and runs only the steps numbered above it, in ascending order. Each step opens the shared
' SqlConnection, runs its DDL and DML through gSubExecutaSQL, saves its own number and closes, so
' a later call resumes after the last number saved. Several steps install triggers, functions and
' procedures that work on the same tables, for example HIMVCORPUpd reacting to the updates that
' RateiaPagto makes. For the licence, gFunGeraChaveAcesso writes a 20-character layout that
' gSubVerificaNumSerie decrypts and reads back, and gFunVerificaModoLicenca turns the mode into
' the gLic_TerProf flag.
Option Strict Off
Option Explicit On
Imports System.Configuration
Imports System.Data.SqlClient
Module modAtuaDB
	
    ''' <summary>
    ''' Every block below follows one pattern: set vVersao, compare it with the saved
    ''' gVersaoDBSalao, open the connection, send one or more batches, save vVersao, close. Steps
    ''' must stay in ascending number order and a new step belongs at the end with a higher number,
    ''' because a database already at a given number skips every step at or below it. If one step
    ''' cannot open the connection but a later one can, the later step saves a higher number and the
    ''' earlier step is not run on later calls.
    ''' </summary>
    Public Sub mSubAtualizaDBSalao()
        ' One SqlConnection object serves all steps; each step hands it to gSubAbreDatabase and
        ' closes it at its end, so no connection is left open between steps.
        Dim TmpDB As New SqlConnection
        Dim NomeDB As String
        Dim vSQL, NomeSrv, Password, UserID, CRLF As String
        ' The connection's first argument comes from the "UserID" setting and the password from
        ' the "Password" setting. Both reads happen before On Error Resume Next, so a missing key
        ' makes Trim fail on Nothing and the error leaves the method instead of being skipped.
        NomeDB = ConfigurationManager.AppSettings("UserID").Trim
        ' The configured password is stored encrypted and is turned back into plain text with
        ' gWordCrypt, the same key that Crypt uses for SENHA_CRYPT and that the licence code uses
        ' for its registry value.
        Password = Decrypt(ConfigurationManager.AppSettings("Password").Trim, gWordCrypt)

        ' Each generated SQL line ends with a CR LF pair, so the text of triggers, functions and
        ' procedures stored in the database keeps one statement part per line.
        CRLF = vbCrLf
        ' From here on, any statement that raises a run-time error is skipped and execution goes
        ' on with the next one. A failing DROP of an absent object, a CREATE of an object that
        ' already exists or a duplicate INSERT does not stop the step, and the step still saves
        ' its number; a saved number therefore records that the step ran, not that each of its
        ' statements succeeded.
        On Error Resume Next
        vSQL = ""
        ' Every step number is a six-digit string; compared as strings, equal-length digit strings
        ' order the same as the numbers they hold, so "100189" sorts after "100188" and "100201"
        ' after "100198".
        Dim vVersao As String = "100188"

        ' The "000000" passed with the parameter name is lower than every step number, so a
        ' database that has never saved a number is taken through every step.
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            ' When gSubAbreDatabase does not return True the step body is skipped and its number
            ' is not saved, so the same step is tried again on the next call.
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                vSQL = ""
                ' gFunSQLCriaCampo returns SQL text for adding one column; the pieces are appended
                ' into a single string so that all four columns go to the server in one
                ' gSubExecutaSQL call.
                vSQL = vSQL & gFunSQLCriaCampo("HINFITEM", "CodSerNFE", "VARCHAR(10) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HINFITEM", "AliISS", "MONEY NULL")
                vSQL = vSQL & gFunSQLCriaCampo("TabGrpElradex", "CodSerNFE", "VARCHAR(10) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("TabGrpElradex", "AliISS", "MONEY NULL")
                gSubExecutaSQL(TmpDB, vSQL)

                ' SegAtivCab rows pair a fixed SeqReg with a display name and a code; SeqReg 1006
                ' added here is given the hierarchy code '001005' in step 100217, so that number
                ' must not change.
                vSQL = "INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) " & _
                       "VALUES (1006,'    Recebimento', 'CMDREC')" & CRLF
                gSubExecutaSQL(TmpDB, vSQL)

                ' The number is saved only after all of the step's SQL has been sent, so a step
                ' interrupted before this call is run again in full on the next call.
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100189"

        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then

                vSQL = ""
                ' The three payment columns are added before the trigger is created because the
                ' trigger body reads MultVlrPagDeposito, VlrPagDeposito and CodCtaDep from
                ' Inserted, and SQL Server rejects a trigger that names columns the table does not
                ' have.
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCORP", "VlrPagDeposito", "MONEY null")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCORP", "MultVlrPagDeposito", "MONEY null")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCORP", "CodCtaDep", "INTEGER null")
                gSubExecutaSQL(TmpDB, vSQL)

                '---->  Trigger de atualizacao do movimento financeiro das comandas 
                vSQL = "DROP TRIGGER HIMVCORPUpd"
                ' CREATE TRIGGER fails when a trigger of the same name exists, so any older
                ' HIMVCORPUpd is dropped first; on a database without it the DROP errors and is
                ' passed over. The DROP and the CREATE go in separate calls because CREATE TRIGGER
                ' has to be the first statement of its batch.
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                ' HIMVCORPUpd fires after every INSERT or UPDATE on HIMVCORP and walks the
                ' affected rows one by one, writing or removing the stock movements and financial
                ' entries that belong to each row. Each payment kind follows the same rule: when
                ' its condition holds, the matching FinMovFinanceiro row is updated if present or
                ' inserted if not, and otherwise it is deleted, so repeated updates of one row
                ' leave at most one entry per kind.
                vSQL = vSQL & "CREATE TRIGGER HIMVCORPUpd ON dbo.HIMVCORP " & CRLF
                vSQL = vSQL & "FOR INSERT,UPDATE" & CRLF
                vSQL = vSQL & "AS" & CRLF
                ' The variables mirror the cursor's thirty columns plus three working values,
                ' @Descricao, @FlaDC and @CodRec, which the loop body fills itself.
                vSQL = vSQL & "DECLARE " & CRLF
                vSQL = vSQL & "   @TipMov        char(4) ," & CRLF
                vSQL = vSQL & "   @CodMov        int, " & CRLF
                vSQL = vSQL & "   @TipDoc        char(4) ," & CRLF
                vSQL = vSQL & "   @CodDoc        char(10) ," & CRLF
                vSQL = vSQL & "   @Data          datetime ," & CRLF
                vSQL = vSQL & "   @Descricao     varchar(255)," & CRLF
                vSQL = vSQL & "   @CodMoe        char(2)," & CRLF
                vSQL = vSQL & "   @NomSacado     char(30)," & CRLF
                vSQL = vSQL & "   @FlaDC         char(1), " & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "   @VlrEsta       money," & CRLF
                vSQL = vSQL & "   @VlrProd       money," & CRLF
                vSQL = vSQL & "   @VlrCheq       money," & CRLF
                vSQL = vSQL & "   @VlrCard       money," & CRLF
                vSQL = vSQL & "   @VlrCash       money," & CRLF
                vSQL = vSQL & "   @VlrDepo       money," & CRLF
                vSQL = vSQL & "   @VlrDolr       money," & CRLF
                vSQL = vSQL & "   @VlrCDeb       money," & CRLF
                vSQL = vSQL & "   @VlrTroc       money," & CRLF
                vSQL = vSQL & "   @VlrGorj       money," & CRLF
                vSQL = vSQL & "   @VlrCota       money," & CRLF
                vSQL = vSQL & "   @VlrPend       money," & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "   @QtdParc       int," & CRLF
                vSQL = vSQL & "   @CodCtaDep     int," & CRLF
                vSQL = vSQL & "   @CodOpeCar     int," & CRLF
                vSQL = vSQL & "   @CodOpeDeb     int," & CRLF
                vSQL = vSQL & "   @FlaPagto      int, " & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "   @TipCtaCR      char(2)," & CRLF
                vSQL = vSQL & "   @CodGrpCR      char(2) ," & CRLF
                vSQL = vSQL & "   @CodCtaCR      integer ," & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "   @TipCtaDB      char(2)," & CRLF
                vSQL = vSQL & "   @CodGrpDB      char(2)," & _
                              "            " & CRLF
                vSQL = vSQL & "   @CodCtaDB      integer," & CRLF
                vSQL = vSQL & "   @CodRec        CHAR(10) " & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "" & CRLF
                ' The cursor reads the Inserted pseudo-table, so it holds exactly the rows touched
                ' by the statement that fired the trigger; the LEFT JOINs keep a row even when no
                ' client or ledger account matches it.
                vSQL = vSQL & "DECLARE CUR_HIMVCORP CURSOR  " & CRLF
                vSQL = vSQL & "     FOR " & CRLF
                vSQL = vSQL & "       SELECT  " & CRLF
                ' Literal columns fill fixed values: the first and fourth become @TipMov and
                ' @TipDoc ('DPIO') and the sixth becomes @CodMoe ('R').
                vSQL = vSQL & "          'DPIO' ," & CRLF
                vSQL = vSQL & "          Inserted.Data," & CRLF
                vSQL = vSQL & "          Inserted.SeqReg," & CRLF
                vSQL = vSQL & "          'DPIO' ," & CRLF
                vSQL = vSQL & "          Inserted.Codigo," & CRLF
                vSQL = vSQL & "          'R' ," & CRLF
                vSQL = vSQL & "          Inserted.VlEstac," & CRLF
                vSQL = vSQL & "          Inserted.VlProduto," & CRLF
                ' The client name comes from StCliente when the client exists and otherwise from
                ' the row's own NOME_CLIEN, cut to 30 characters so it fits @NomSacado, declared
                ' char(30).
                vSQL = vSQL & "          SUBSTRING(COALESCE(StCliente.NomCli, Inserted.NOME_CLIEN),1,30) ," & _
                              CRLF
                ' These six columns form the two account triples passed to GravaMovItem: 'OP',
                ' '09' and the client's SeqReg (0 when no client matches) go to the debit side,
                ' and 'RS', '05' and the salon's SysContaContabil SeqReg go to the credit side.
                vSQL = vSQL & "          'OP'," & CRLF
                vSQL = vSQL & "          '09'," & CRLF
                vSQL = vSQL & "          COALESCE(StCliente.SeqReg,0) ," & CRLF
                vSQL = vSQL & "          'RS' ," & CRLF
                vSQL = vSQL & "          '05' ," & CRLF
                vSQL = vSQL & "          SysContaContabil.SeqReg ," & CRLF
                vSQL = vSQL & "" & CRLF
                ' Tip and change default to 0, so the comparisons below such as @VlrCash >
                ' @VlrTroc never meet a NULL, which would make the condition false.
                vSQL = vSQL & "          COALESCE(Inserted.VLGORJETA, 0) ," & CRLF
                vSQL = vSQL & "          COALESCE(Inserted.VLTROCO  , 0) ," & CRLF
                ' For each payment kind the Mult column wins when it is not NULL and the plain
                ' VlrPag column is used otherwise. RateiaPagto sets every Mult column to NULL on
                ' the rows it splits, so for those rows the trigger reads the per-row split values
                ' instead.
                vSQL = vSQL & "          COALESCE(Inserted.MultVlrPagCash   , Inserted.VlrPagCash   , 0) ," & _
                              CRLF
                vSQL = vSQL & "          COALESCE(Inserted.MultVlrPagDeposito , Inserted.VlrPagDeposito , 0) ," & _
                              CRLF
                vSQL = vSQL & "          COALESCE(Inserted.MultVlrPagDolr   , Inserted.VlrPagDolr   , 0) ," & _
                              CRLF
                vSQL = vSQL & "          COALESCE(Inserted.MultVlrPagCheq   , Inserted.VlrPagCheq   , 0) ," & _
                              CRLF
                vSQL = vSQL & "          COALESCE(Inserted.MultVlrPagCard   , Inserted.VlrPagCard   , 0) ," & _
                              CRLF
                vSQL = vSQL & "          COALESCE(Inserted.MultVlrPagCardDeb, Inserted.VlrPagCardDeb, 0) ," & _
                              CRLF
                vSQL = vSQL & "          COALESCE(Inserted.MultVlrPagPend   , Inserted.VlrPagPend   , 0) ," & _
                              CRLF
                vSQL = vSQL & "" & CRLF
                ' Dolar lands in @VlrCota and later multiplies @VlrDolr to value the dollar
                ' receipt in local currency.
                vSQL = vSQL & "          COALESCE(Inserted.Dolar , 0)," & CRLF
                ' An instalment count of NULL or 0 is turned into 1, so @QtdParc is never below 1
                ' for a row whose QtdPrest is NULL or 0.
                vSQL = vSQL & "          CASE WHEN COALESCE(Inserted.QtdPrest ,0) = 0 THEN 1 ELSE Inserted.QtdPrest END ," & _
                              CRLF
                vSQL = vSQL & "          Inserted.CodCtaDep ," & CRLF
                vSQL = vSQL & "          Inserted.CodOpeCard ," & CRLF
                ' Adding 100 maps the electronic cheque operator code onto the same number range
                ' that TabCartEleUpd uses for SysOpCartao.SeqReg (CodCart + 100).
                vSQL = vSQL & "          Inserted.CodOpeChqEle + 100 ," & CRLF
                ' @FlaPagto is 1 only for rows with no COD_PAG. Rows that point to another row
                ' through COD_PAG get 0, and every financial block below requires @FlaPagto = 1,
                ' so their cheque, cash, dollar, deposit, change and customer-account entries are
                ' deleted rather than written.
                vSQL = vSQL & "          CASE WHEN Inserted.COD_PAG IS NULL THEN 1 ELSE 0 END " & CRLF
                vSQL = vSQL & "       FROM  " & CRLF
                vSQL = vSQL & "          Inserted" & CRLF
                vSQL = vSQL & "          LEFT JOIN StCliente" & CRLF
                vSQL = vSQL & "            ON StCliente.CodCli = Inserted.COD_CLI" & CRLF
                vSQL = vSQL & "          LEFT JOIN SysContaContabil" & CRLF
                ' The salon's ledger account is found by prefixing '00' to the two-character
                ' Salao, so salon '03' is looked up as Codigo '0003'; a salon without such an
                ' account leaves the credit account NULL.
                vSQL = vSQL & "            ON SysContaContabil.Codigo = '00' + Inserted.Salao " & CRLF
                vSQL = vSQL & "OPEN CUR_HIMVCORP " & CRLF
                ' FETCH INTO assigns by position, not by name: the third SELECT column SeqReg
                ' lands in @CodMov and the fifth, Codigo, in @CodDoc. Any column added to the
                ' cursor needs its variable in the same place here and in the FETCH at the end of
                ' the loop.
                vSQL = vSQL & "FETCH NEXT FROM CUR_HIMVCORP INTO " & CRLF
                vSQL = vSQL & "   @TipMov     ," & CRLF
                vSQL = vSQL & "   @Data       ," & CRLF
                vSQL = vSQL & "   @CodMov     ," & CRLF
                vSQL = vSQL & "   @TipDoc     ," & CRLF
                vSQL = vSQL & "   @CodDoc     ," & CRLF
                vSQL = vSQL & "   @CodMoe     ," & CRLF
                vSQL = vSQL & "   @VlrEsta    ," & CRLF
                vSQL = vSQL & "   @VlrProd    ," & CRLF
                vSQL = vSQL & "   @NomSacado  ," & CRLF
                vSQL = vSQL & "   @TipCtaDB   ," & CRLF
                vSQL = vSQL & "   @CodGrpDB   ," & CRLF
                vSQL = vSQL & "   @CodCtaDB   ," & CRLF
                vSQL = vSQL & "   @TipCtaCR   ," & CRLF
                vSQL = vSQL & "   @CodGrpCR   ," & CRLF
                vSQL = vSQL & "   @CodCtaCR   ," & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "   @VlrGorj    ," & CRLF
                vSQL = vSQL & "   @VlrTroc    ," & CRLF
                vSQL = vSQL & "   @VlrCash    ," & CRLF
                vSQL = vSQL & "   @VlrDepo    ," & CRLF
                vSQL = vSQL & "   @VlrDolr    ," & CRLF
                vSQL = vSQL & "   @VlrCheq    ," & CRLF
                vSQL = vSQL & "   @VlrCard    ," & CRLF
                vSQL = vSQL & "   @VlrCDeb    ," & CRLF
                vSQL = vSQL & "   @VlrPend    ," & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "   @VlrCota    ," & CRLF
                vSQL = vSQL & "   @QtdParc    ," & CRLF
                vSQL = vSQL & "   @CodCtaDep  ," & CRLF
                vSQL = vSQL & "   @CodOpeCar  ," & CRLF
                vSQL = vSQL & "   @CodOpeDeb  ," & CRLF
                vSQL = vSQL & "   @FlaPagto " & CRLF
                vSQL = vSQL & "" & CRLF
                ' The loop stops once FETCH reports -1, which happens after the last affected row
                ' has been read.
                vSQL = vSQL & "WHILE (@@FETCH_STATUS <> -1) " & CRLF
                vSQL = vSQL & "   BEGIN " & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "    /*---->  Movimento de venda de produtos */" & CRLF
                ' A product value above zero posts a 'DPPR' movement for the row; zero or less
                ' removes any 'DPPR' movement stored for the same @CodMov, so lowering the value
                ' to zero on a later update undoes the earlier posting.
                vSQL = vSQL & "    IF @VlrProd > 0  " & CRLF
                vSQL = vSQL & "       BEGIN " & CRLF
                vSQL = vSQL & "       SELECT @Descricao =  'Venda de produtos. Doc Num: ' + ltrim(rtrim(@CodDoc)) " & CRLF
                ' GravaMovItem receives the salon account as the credit side and the client
                ' account as the debit side, with company 1 fixed on both sides and the row's date
                ' and currency.
                vSQL = vSQL & "       EXEC GravaMovItem " & CRLF
                vSQL = vSQL & "          @TipMov = 'DPPR'," & CRLF
                vSQL = vSQL & "          @CodMov = @CodMov ," & CRLF
                vSQL = vSQL & "          @TipDoc = @TipDoc," & CRLF
                vSQL = vSQL & "          @CodDoc = @CodDoc," & CRLF
                vSQL = vSQL & "          @Descricao = @Descricao," & CRLF
                vSQL = vSQL & "          @DtaOpr = @Data," & CRLF
                vSQL = vSQL & "          @CodMoe = @CodMoe," & CRLF
                vSQL = vSQL & "          @ValorMoe = @VlrProd," & CRLF
                vSQL = vSQL & "       " & CRLF
                vSQL = vSQL & "          @CodEmpCR = 1," & CRLF
                vSQL = vSQL & "          @TipCtaCR = @TipCtaCR,       " & CRLF
                vSQL = vSQL & "          @CodGrpCR = @CodGrpCR," & CRLF
                vSQL = vSQL & "          @CodCtaCR = @CodCtaCR," & CRLF
                vSQL = vSQL & "       /*Parametros da conta credito   */" & CRLF
                vSQL = vSQL & "          @CodEmpDB = 1," & CRLF
                vSQL = vSQL & "          @TipCtaDB = @TipCtaDB,       " & CRLF
                vSQL = vSQL & "          @CodGrpDB = @CodGrpDB," & CRLF
                vSQL = vSQL & "          @CodCtaDB = @CodCtaDB" & CRLF
                vSQL = vSQL & "      END " & CRLF
                vSQL = vSQL & "    ELSE" & CRLF
                vSQL = vSQL & "      DELETE FROM " & CRLF
                vSQL = vSQL & "         SysMovItem " & CRLF
                vSQL = vSQL & "      WHERE " & CRLF
                vSQL = vSQL & "         TipMov = 'DPPR' AND" & CRLF
                vSQL = vSQL & "         CodMov = @CodMov" & CRLF
                vSQL = vSQL & "    " & CRLF
                vSQL = vSQL & "    /*---->  Movimento de estacionamento */"
                vSQL = vSQL & "" & CRLF
                ' Parking follows the same write-or-remove rule as products, under movement type
                ' 'DPES'.
                vSQL = vSQL & "    IF @VlrEsta > 0  " & CRLF
                vSQL = vSQL & "       BEGIN " & CRLF
                vSQL = vSQL & "       SELECT @Descricao =  'Estacionamento. Doc Num: ' + ltrim(rtrim(@CodDoc)) " & CRLF
                vSQL = vSQL & "       EXEC GravaMovItem " & CRLF
                vSQL = vSQL & "          @TipMov = 'DPES'," & CRLF
                vSQL = vSQL & "          @CodMov = @CodMov ," & CRLF
                vSQL = vSQL & "          @TipDoc = @TipDoc," & CRLF
                vSQL = vSQL & "          @CodDoc = @CodDoc," & CRLF
                vSQL = vSQL & "          @Descricao = @Descricao," & CRLF
                vSQL = vSQL & "          @DtaOpr = @Data," & CRLF
                vSQL = vSQL & "          @CodMoe = @CodMoe," & CRLF
                vSQL = vSQL & "          @ValorMoe = @VlrEsta," & CRLF
                vSQL = vSQL & "       " & CRLF
                vSQL = vSQL & "          @CodEmpCR = 1," & CRLF
                vSQL = vSQL & "          @TipCtaCR = @TipCtaCR," & CRLF
                vSQL = vSQL & "          @CodGrpCR = @CodGrpCR," & CRLF
                vSQL = vSQL & "          @CodCtaCR = @CodCtaCR," & CRLF
                vSQL = vSQL & "       /*Parametros da conta credito   */" & CRLF
                vSQL = vSQL & "          @CodEmpDB = 1," & CRLF
                vSQL = vSQL & "          @TipCtaDB = @TipCtaDB,       " & CRLF
                vSQL = vSQL & "          @CodGrpDB = @CodGrpDB," & CRLF
                vSQL = vSQL & "          @CodCtaDB = @CodCtaDB" & CRLF
                vSQL = vSQL & "      END " & CRLF
                vSQL = vSQL & "    ELSE" & CRLF
                vSQL = vSQL & "      DELETE FROM " & CRLF
                vSQL = vSQL & "         SysMovItem " & CRLF
                vSQL = vSQL & "      WHERE " & CRLF
                vSQL = vSQL & "         TipMov = 'DPES' AND" & CRLF
                vSQL = vSQL & "         CodMov = @CodMov" & CRLF

                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "    /*---->  Financeiro de cheque */"
                vSQL = vSQL & "" & CRLF
                ' @CodRec is the document code without trailing spaces followed by '2', so
                ' document 'A123' looks up receipt 'A1232'.
                vSQL = vSQL & "    SELECT @CodRec =  RTRIM(@CodDoc) + '2'" & CRLF
                vSQL = vSQL & "" & CRLF
                ' This block only removes: when no cheque value is left or the row points to
                ' another through COD_PAG, the cheque and receipt records for that store account
                ' and receipt code are deleted. No cheque records are written here.
                vSQL = vSQL & "    IF @VlrCheq = 0 OR @FlaPagto = 0" & CRLF
                vSQL = vSQL & "       BEGIN " & CRLF
                vSQL = vSQL & "       DELETE" & CRLF
                vSQL = vSQL & "          FinOprRecCheque " & CRLF
                vSQL = vSQL & "       WHERE " & CRLF
                vSQL = vSQL & "          CodLoj       = @CodCtaCR AND " & CRLF
                vSQL = vSQL & "          CodRec       = @CodRec  " & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "       DELETE " & CRLF
                vSQL = vSQL & "          FinOprRecibo " & CRLF
                vSQL = vSQL & "       WHERE " & CRLF
                vSQL = vSQL & "          CodLoj       = @CodCtaCR AND " & CRLF
                vSQL = vSQL & "          CodRec       = @CodRec  " & CRLF
                vSQL = vSQL & "       END " & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "    /*---->  Financeiro de Cash */"
                vSQL = vSQL & "" & CRLF
                ' Cash is posted only when it exceeds the change given; with cash 100 and change
                ' 20 the entry is a credit of 80. When change is equal or larger the cash entry is
                ' removed and the change block below decides instead.
                vSQL = vSQL & "    IF @VlrCash <> 0 AND @VlrCash > @VlrTroc AND @FlaPagto = 1" & CRLF
                vSQL = vSQL & "       BEGIN  " & CRLF
                ' The existence test uses the same four keys as the UPDATE and the DELETE (group
                ' '08', account, 'DPIO', movement), keeping a single cash entry per row however
                ' often the row is updated.
                vSQL = vSQL & "       IF EXISTS (  " & CRLF
                vSQL = vSQL & "                    SELECT " & CRLF
                vSQL = vSQL & "                       * " & CRLF
                vSQL = vSQL & "                    FROM " & CRLF
                vSQL = vSQL & "                       FinMovFinanceiro " & CRLF
                vSQL = vSQL & "                    WHERE " & CRLF
                vSQL = vSQL & "                       CodGrpCta = '08' AND " & CRLF
                vSQL = vSQL & "                       CodCta    = @CodCtaCR AND " & CRLF
                vSQL = vSQL & "                       TipMov    = 'DPIO'  AND " & CRLF
                vSQL = vSQL & "                       CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "                  )  " & CRLF
                vSQL = vSQL & "           UPDATE " & CRLF
                vSQL = vSQL & "              FinMovFinanceiro " & CRLF
                vSQL = vSQL & "           SET  " & CRLF
                vSQL = vSQL & "              CodGrpCta       = '08' , " & CRLF
                vSQL = vSQL & "              CodCta          = @CodCtaCR , " & CRLF
                vSQL = vSQL & "              TipMov          = 'DPIO' , " & CRLF
                vSQL = vSQL & "              CodMov          = @CodMov ,  " & CRLF
                vSQL = vSQL & "              TipDoc          = 'DPIO' , " & CRLF
                vSQL = vSQL & "              Observacao      = 'Recebimento em Cash Comanda: ' + @CodDoc , " & CRLF
                vSQL = vSQL & "              DtaOpr          = @Data,  " & CRLF
                vSQL = vSQL & "              DtaEfet         = @Data,  " & CRLF
                vSQL = vSQL & "              FlaConciliado   = 1, " & CRLF
                vSQL = vSQL & "              FlaSistema      = 1, " & CRLF
                vSQL = vSQL & "              FlaDC           = 'C', " & CRLF
                ' The stored value is net of change: cash 100 with change 20 stores 80.
                vSQL = vSQL & "              VlrTotal        = @VlrCash - @VlrTroc" & CRLF
                vSQL = vSQL & "           WHERE " & CRLF
                vSQL = vSQL & "              CodGrpCta = '08' AND " & CRLF
                vSQL = vSQL & "              CodCta    = @CodCtaCR AND " & CRLF
                vSQL = vSQL & "              TipMov    = 'DPIO'  AND " & CRLF
                vSQL = vSQL & "              CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "        ELSE " & CRLF
                vSQL = vSQL & "           INSERT INTO FinMovFinanceiro " & CRLF
                vSQL = vSQL & "           (" & CRLF
                vSQL = vSQL & "                CodGrpCta ,      " & CRLF
                vSQL = vSQL & "                CodCta    ,      " & CRLF
                vSQL = vSQL & "                TipMov    ,      " & CRLF
                vSQL = vSQL & "                CodMov    ,      " & CRLF
                vSQL = vSQL & "                TipDoc    ,      " & CRLF
                vSQL = vSQL & "                Observacao ,     " & CRLF
                vSQL = vSQL & "                DtaOpr    ,      " & CRLF
                vSQL = vSQL & "                DtaEfet   ,      " & CRLF
                vSQL = vSQL & "                FlaConciliado ,  " & CRLF
                vSQL = vSQL & "                FlaSistema ,     " & CRLF
                vSQL = vSQL & "                FlaDC     ,      " & CRLF
                vSQL = vSQL & "                VlrTotal        " & CRLF
                vSQL = vSQL & "           ) " & CRLF
                vSQL = vSQL & "              VALUES " & CRLF
                vSQL = vSQL & "           (" & CRLF
                vSQL = vSQL & "                '08' , " & CRLF
                vSQL = vSQL & "                @CodCtaCR , " & CRLF
                vSQL = vSQL & "                'DPIO' , " & CRLF
                vSQL = vSQL & "                @CodMov ,  " & CRLF
                vSQL = vSQL & "                'DPIO' , " & CRLF
                vSQL = vSQL & "                'Recebimento em Cash Comanda: ' +  @CodDoc , " & CRLF
                vSQL = vSQL & "                @Data,  " & CRLF
                vSQL = vSQL & "                @Data,  " & CRLF
                vSQL = vSQL & "                1, " & CRLF
                vSQL = vSQL & "                1, " & CRLF
                vSQL = vSQL & "                'C', " & CRLF
                vSQL = vSQL & "                @VlrCash - @VlrTroc" & CRLF
                vSQL = vSQL & "           ) " & CRLF
                vSQL = vSQL & "       END   " & CRLF
                ' The delete runs whenever the cash condition fails, including a row that points
                ' to another through COD_PAG, so an earlier cash entry does not survive such an
                ' update.
                vSQL = vSQL & "    ELSE " & CRLF
                vSQL = vSQL & "       DELETE " & CRLF
                vSQL = vSQL & "          FinMovFinanceiro " & CRLF
                vSQL = vSQL & "       WHERE " & CRLF
                vSQL = vSQL & "          CodGrpCta = '08' AND " & CRLF
                vSQL = vSQL & "          CodCta    = @CodCtaCR AND " & CRLF
                vSQL = vSQL & "          TipMov    = 'DPIO'  AND " & CRLF
                vSQL = vSQL & "          CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "    /*---->  Financeiro de Cash - US */"
                vSQL = vSQL & "" & CRLF
                ' Dollar receipts are kept apart from cash by movement type 'DOLR', so the same
                ' row can hold one cash entry and one dollar entry in group '08'.
                vSQL = vSQL & "    IF @VlrDolr <> 0 AND @FlaPagto = 1" & CRLF
                vSQL = vSQL & "       BEGIN  " & CRLF
                vSQL = vSQL & "       IF EXISTS (  " & CRLF
                vSQL = vSQL & "                    SELECT " & CRLF
                vSQL = vSQL & "                       * " & CRLF
                vSQL = vSQL & "                    FROM " & CRLF
                vSQL = vSQL & "                       FinMovFinanceiro " & CRLF
                vSQL = vSQL & "                    WHERE " & CRLF
                vSQL = vSQL & "                       CodGrpCta = '08' AND " & CRLF
                vSQL = vSQL & "                       CodCta    = @CodCtaCR AND " & CRLF
                vSQL = vSQL & "                       TipMov    = 'DOLR'  AND " & CRLF
                vSQL = vSQL & "                       CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "                  )  " & CRLF
                vSQL = vSQL & "           UPDATE " & CRLF
                vSQL = vSQL & "              FinMovFinanceiro " & CRLF
                vSQL = vSQL & "           SET  " & CRLF
                vSQL = vSQL & "              CodGrpCta       = '08' , " & CRLF
                vSQL = vSQL & "              CodCta          = @CodCtaCR , " & CRLF
                vSQL = vSQL & "              TipMov          = 'DOLR' , " & CRLF
                vSQL = vSQL & "              CodMov          = @CodMov ,  " & CRLF
                vSQL = vSQL & "              TipDoc          = 'DPIO' , " & CRLF
                ' The description embeds the dollar amount as text, so after an update the
                ' observation shows the dollar figure while VlrTotal holds the converted value.
                vSQL = vSQL & "              Observacao      = 'Recebimento em Dolar (' + RTRIM(CONVERT(VARCHAR(20), @VlrDolr)) +  '): Comanda: ' + @CodDoc , " & CRLF
                vSQL = vSQL & "              DtaOpr          = @Data,  " & CRLF
                vSQL = vSQL & "              DtaEfet         = @Data,  " & CRLF
                vSQL = vSQL & "              FlaConciliado   = 1, " & CRLF
                vSQL = vSQL & "              FlaSistema      = 1, " & CRLF
                vSQL = vSQL & "              FlaDC           = 'C', " & CRLF
                ' The stored total is the dollar amount times the rate read into @VlrCota: 10
                ' dollars at 5.20 stores 52.00.
                vSQL = vSQL & "              VlrTotal        = @VlrDolr * @VlrCota" & CRLF
                vSQL = vSQL & "           WHERE " & CRLF
                vSQL = vSQL & "              CodGrpCta = '08' AND " & CRLF
                vSQL = vSQL & "              CodCta    = @CodCtaCR AND " & CRLF
                vSQL = vSQL & "              TipMov    = 'DOLR'  AND " & CRLF
                vSQL = vSQL & "              CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "        ELSE " & CRLF
                vSQL = vSQL & "           INSERT INTO FinMovFinanceiro " & CRLF
                vSQL = vSQL & "           (" & CRLF
                vSQL = vSQL & "                CodGrpCta ,      " & CRLF
                vSQL = vSQL & "                CodCta    ,      " & CRLF
                vSQL = vSQL & "                TipMov    ,      " & CRLF
                vSQL = vSQL & "                CodMov    ,      " & CRLF
                vSQL = vSQL & "                TipDoc    ,      " & CRLF
                vSQL = vSQL & "                Observacao ,     " & CRLF
                vSQL = vSQL & "                DtaOpr    ,      " & CRLF
                vSQL = vSQL & "                DtaEfet   ,      " & CRLF
                vSQL = vSQL & "                FlaConciliado ,  " & CRLF
                vSQL = vSQL & "                FlaSistema ,     " & CRLF
                vSQL = vSQL & "                FlaDC     ,      " & CRLF
                vSQL = vSQL & "                VlrTotal        " & CRLF
                vSQL = vSQL & "           ) " & CRLF
                vSQL = vSQL & "              VALUES " & CRLF
                vSQL = vSQL & "           (" & CRLF
                vSQL = vSQL & "                '08' , " & CRLF
                vSQL = vSQL & "                @CodCtaCR , " & CRLF
                vSQL = vSQL & "                'DOLR' , " & CRLF
                vSQL = vSQL & "                @CodMov ,  " & CRLF
                vSQL = vSQL & "                'DPIO' , " & CRLF
                vSQL = vSQL & "                'Recebimento em Dolar (' + RTRIM(CONVERT(VARCHAR(20), @VlrDolr)) +  '): Comanda: ' + @CodDoc , " & CRLF
                vSQL = vSQL & "                @Data,  " & CRLF
                vSQL = vSQL & "                @Data,  " & CRLF
                vSQL = vSQL & "                1, " & CRLF
                vSQL = vSQL & "                1, " & CRLF
                vSQL = vSQL & "                'C', " & CRLF
                vSQL = vSQL & "                @VlrDolr * @VlrCota" & CRLF
                vSQL = vSQL & "           ) " & CRLF
                vSQL = vSQL & "       END   " & CRLF
                vSQL = vSQL & "    ELSE " & CRLF
                vSQL = vSQL & "       DELETE " & CRLF
                vSQL = vSQL & "          FinMovFinanceiro " & CRLF
                vSQL = vSQL & "       WHERE " & CRLF
                vSQL = vSQL & "          CodGrpCta = '08' AND " & CRLF
                vSQL = vSQL & "          CodCta    = @CodCtaCR AND " & CRLF
                vSQL = vSQL & "          TipMov    = 'DOLR'  AND " & CRLF
                vSQL = vSQL & "          CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "" & CRLF

                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "    /*---->  Financeiro de Deposito */"
                vSQL = vSQL & "" & CRLF
                ' Deposits post to group '01' under the deposit account chosen on the row, not the
                ' salon's account used by the cash entries.
                vSQL = vSQL & "    IF @VlrDepo <> 0 AND @FlaPagto = 1" & CRLF
                vSQL = vSQL & "       BEGIN  " & CRLF
                vSQL = vSQL & "       IF EXISTS (  " & CRLF
                vSQL = vSQL & "                    SELECT " & CRLF
                vSQL = vSQL & "                       * " & CRLF
                vSQL = vSQL & "                    FROM " & CRLF
                vSQL = vSQL & "                       FinMovFinanceiro " & CRLF
                vSQL = vSQL & "                    WHERE " & CRLF
                vSQL = vSQL & "                       CodGrpCta = '01' AND " & CRLF
                ' A match requires the same deposit account, so when the row's deposit account
                ' changes the test fails and the insert branch runs.
                vSQL = vSQL & "                       CodCta    = @CodCtaDep AND " & CRLF
                vSQL = vSQL & "                       TipMov    = 'DPIO'  AND " & CRLF
                vSQL = vSQL & "                       CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "                  )  " & CRLF
                vSQL = vSQL & "           UPDATE " & CRLF
                vSQL = vSQL & "              FinMovFinanceiro " & CRLF
                vSQL = vSQL & "           SET  " & CRLF
                vSQL = vSQL & "              CodGrpCta       = '01' , " & CRLF
                vSQL = vSQL & "              CodCta          = @CodCtaDep , " & CRLF
                vSQL = vSQL & "              TipMov          = 'DPIO' , " & CRLF
                vSQL = vSQL & "              CodMov          = @CodMov ,  " & CRLF
                vSQL = vSQL & "              TipDoc          = 'DPIO' , " & CRLF
                vSQL = vSQL & "              Observacao      = 'Recebimento em Deposito Comanda: ' + @CodDoc , " & CRLF
                vSQL = vSQL & "              DtaOpr          = @Data,  " & CRLF
                vSQL = vSQL & "              DtaEfet         = @Data,  " & CRLF
                vSQL = vSQL & "              FlaConciliado   = 1, " & CRLF
                vSQL = vSQL & "              FlaSistema      = 1, " & CRLF
                vSQL = vSQL & "              FlaDC           = 'C', " & CRLF
                vSQL = vSQL & "              VlrTotal        = @VlrDepo " & CRLF
                vSQL = vSQL & "           WHERE " & CRLF
                vSQL = vSQL & "              CodGrpCta = '01' AND " & CRLF
                vSQL = vSQL & "              CodCta    = @CodCtaDep AND " & CRLF
                vSQL = vSQL & "              TipMov    = 'DPIO'  AND " & CRLF
                vSQL = vSQL & "              CodMov    = @CodMov" & CRLF
                ' The insert branch first removes any group '01' 'DPIO' entry for the movement
                ' whatever its account, then inserts the new one; moving a deposit from account 7
                ' to account 9 thus replaces the account-7 entry instead of leaving two.
                vSQL = vSQL & "        ELSE " & CRLF
                vSQL = vSQL & "           BEGIN"
                vSQL = vSQL & "           DELETE " & CRLF
                vSQL = vSQL & "               FinMovFinanceiro " & CRLF
                vSQL = vSQL & "           WHERE " & CRLF
                vSQL = vSQL & "               CodGrpCta = '01' AND " & CRLF
                vSQL = vSQL & "               TipMov    = 'DPIO'  AND " & CRLF
                vSQL = vSQL & "               CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "           INSERT INTO FinMovFinanceiro " & CRLF
                vSQL = vSQL & "           (" & CRLF
                vSQL = vSQL & "                CodGrpCta ,      " & CRLF
                vSQL = vSQL & "                CodCta    ,      " & CRLF
                vSQL = vSQL & "                TipMov    ,      " & CRLF
                vSQL = vSQL & "                CodMov    ,      " & CRLF
                vSQL = vSQL & "                TipDoc    ,      " & CRLF
                vSQL = vSQL & "                Observacao ,     " & CRLF
                vSQL = vSQL & "                DtaOpr    ,      " & CRLF
                vSQL = vSQL & "                DtaEfet   ,      " & CRLF
                vSQL = vSQL & "                FlaConciliado ,  " & CRLF
                vSQL = vSQL & "                FlaSistema ,     " & CRLF
                vSQL = vSQL & "                FlaDC     ,      " & CRLF
                vSQL = vSQL & "                VlrTotal        " & CRLF
                vSQL = vSQL & "           ) " & CRLF
                vSQL = vSQL & "              VALUES " & CRLF
                vSQL = vSQL & "           (" & CRLF
                vSQL = vSQL & "                '01' , " & CRLF
                vSQL = vSQL & "                @CodCtaDep , " & CRLF
                vSQL = vSQL & "                'DPIO' , " & CRLF
                vSQL = vSQL & "                @CodMov ,  " & CRLF
                vSQL = vSQL & "                'DPIO' , " & CRLF
                vSQL = vSQL & "                'Recebimento em Deposito Comanda: ' +  @CodDoc , " & CRLF
                vSQL = vSQL & "                @Data,  " & CRLF
                vSQL = vSQL & "                @Data,  " & CRLF
                vSQL = vSQL & "                1, " & CRLF
                vSQL = vSQL & "                1, " & CRLF
                vSQL = vSQL & "                'C', " & CRLF
                vSQL = vSQL & "                @VlrDepo" & CRLF
                vSQL = vSQL & "           ) " & CRLF
                vSQL = vSQL & "           END   " & CRLF
                vSQL = vSQL & "       END   " & CRLF
                ' With no deposit value, or when the row points to another through COD_PAG, every
                ' group '01' 'DPIO' entry of the movement is removed regardless of account.
                vSQL = vSQL & "    ELSE " & CRLF
                vSQL = vSQL & "       DELETE " & CRLF
                vSQL = vSQL & "          FinMovFinanceiro " & CRLF
                vSQL = vSQL & "       WHERE " & CRLF
                vSQL = vSQL & "          CodGrpCta = '01' AND " & CRLF
                vSQL = vSQL & "          TipMov    = 'DPIO'  AND " & CRLF
                vSQL = vSQL & "          CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "    /*---->  Financeiro de Troco */"
                vSQL = vSQL & "" & CRLF
                ' Change is posted as a debit only when it exceeds the cash taken: cash 50 with
                ' change 70 stores a debit of 20. When cash and change are equal, both this entry
                ' and the cash entry are deleted, since neither condition holds.
                vSQL = vSQL & "    IF @VlrTroc <> 0 AND @VlrTroc > @VlrCash AND @FlaPagto = 1" & CRLF
                vSQL = vSQL & "       BEGIN  " & CRLF
                vSQL = vSQL & "       IF EXISTS (  " & CRLF
                vSQL = vSQL & "                    SELECT " & CRLF
                vSQL = vSQL & "                       * " & CRLF
                vSQL = vSQL & "                    FROM " & CRLF
                vSQL = vSQL & "                       FinMovFinanceiro " & CRLF
                vSQL = vSQL & "                    WHERE " & CRLF
                vSQL = vSQL & "                       CodGrpCta = '08' AND " & CRLF
                vSQL = vSQL & "                       CodCta    = @CodCtaCR AND " & CRLF
                vSQL = vSQL & "                       TipMov    = 'TROC'  AND " & CRLF
                vSQL = vSQL & "                       CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "                  )  " & CRLF
                vSQL = vSQL & "           UPDATE " & CRLF
                vSQL = vSQL & "              FinMovFinanceiro " & CRLF
                vSQL = vSQL & "           SET  " & CRLF
                vSQL = vSQL & "              CodGrpCta       = '08' , " & CRLF
                vSQL = vSQL & "              CodCta          = @CodCtaCR , " & CRLF
                vSQL = vSQL & "              TipMov          = 'TROC' , " & CRLF
                vSQL = vSQL & "              CodMov          = @CodMov ,  " & CRLF
                vSQL = vSQL & "              TipDoc          = 'DPIO' , " & CRLF
                vSQL = vSQL & "              Observacao      = 'Troco Comanda: ' + @CodDoc , " & CRLF
                vSQL = vSQL & "              DtaOpr          = @Data,  " & CRLF
                vSQL = vSQL & "              DtaEfet         = @Data,  " & CRLF
                vSQL = vSQL & "              FlaConciliado   = 1, " & CRLF
                vSQL = vSQL & "              FlaSistema      = 1, " & CRLF
                vSQL = vSQL & "              FlaDC           = 'D', " & CRLF
                ' The debit is the excess of change over cash, the mirror of the cash block's cash
                ' minus change.
                vSQL = vSQL & "              VlrTotal        = @VlrTroc - @VlrCash " & CRLF
                vSQL = vSQL & "           WHERE " & CRLF
                vSQL = vSQL & "              CodGrpCta = '08' AND " & CRLF
                vSQL = vSQL & "              CodCta    = @CodCtaCR AND " & CRLF
                vSQL = vSQL & "              TipMov    = 'TROC'  AND " & CRLF
                vSQL = vSQL & "              CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "        ELSE " & CRLF
                vSQL = vSQL & "           INSERT INTO FinMovFinanceiro " & CRLF
                vSQL = vSQL & "           (" & CRLF
                vSQL = vSQL & "                CodGrpCta ,      " & CRLF
                vSQL = vSQL & "                CodCta    ,      " & CRLF
                vSQL = vSQL & "                TipMov    ,      " & CRLF
                vSQL = vSQL & "                CodMov    ,      " & CRLF
                vSQL = vSQL & "                TipDoc    ,      " & CRLF
                vSQL = vSQL & "                Observacao ,     " & CRLF
                vSQL = vSQL & "                DtaOpr    ,      " & CRLF
                vSQL = vSQL & "                DtaEfet   ,      " & CRLF
                vSQL = vSQL & "                FlaConciliado ,  " & CRLF
                vSQL = vSQL & "                FlaSistema ,     " & CRLF
                vSQL = vSQL & "                FlaDC     ,      " & CRLF
                vSQL = vSQL & "                VlrTotal        " & CRLF
                vSQL = vSQL & "           ) " & CRLF
                vSQL = vSQL & "              VALUES " & CRLF
                vSQL = vSQL & "           (" & CRLF
                vSQL = vSQL & "                '08' , " & CRLF
                vSQL = vSQL & "                @CodCtaCR , " & CRLF
                vSQL = vSQL & "                'TROC' , " & CRLF
                vSQL = vSQL & "                @CodMov ,  " & CRLF
                vSQL = vSQL & "                'DPIO' , " & CRLF
                vSQL = vSQL & "                'Troco Comanda: ' + @CodDoc , " & CRLF
                vSQL = vSQL & "                @Data,  " & CRLF
                vSQL = vSQL & "                @Data,  " & CRLF
                vSQL = vSQL & "                1, " & CRLF
                vSQL = vSQL & "                1, " & CRLF
                vSQL = vSQL & "                'D', " & CRLF
                vSQL = vSQL & "                @VlrTroc - @VlrCash " & CRLF
                vSQL = vSQL & "           ) " & CRLF
                vSQL = vSQL & "       END   " & CRLF
                vSQL = vSQL & "    ELSE " & CRLF
                vSQL = vSQL & "       DELETE " & CRLF
                vSQL = vSQL & "          FinMovFinanceiro " & CRLF
                vSQL = vSQL & "       WHERE " & CRLF
                vSQL = vSQL & "          CodGrpCta = '08' AND " & CRLF
                vSQL = vSQL & "          CodCta    = @CodCtaCR AND " & CRLF
                vSQL = vSQL & "          TipMov    = 'TROC'  AND " & CRLF
                vSQL = vSQL & "          CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "    /*---->  Financeiro - Caixa Cliente */"
                vSQL = vSQL & "" & CRLF
                ' A non-zero pending amount goes to the client's own account: a negative amount is
                ' flipped and stored as a debit, a positive one as a credit, so -35 stores 35 with
                ' FlaDC 'D' and 35 stores 35 with 'C'.
                vSQL = vSQL & "    IF @VlrPend <> 0 AND @FlaPagto = 1" & CRLF
                vSQL = vSQL & "       BEGIN  " & CRLF
                vSQL = vSQL & "       IF @VlrPend < 0 " & CRLF
                vSQL = vSQL & "          SELECT " & CRLF
                vSQL = vSQL & "             @VlrPend   = @VlrPend * -1," & CRLF
                vSQL = vSQL & "             @FlaDC     = 'D' ," & CRLF
                vSQL = vSQL & "             @Descricao = 'DEBITO - CONTA CLIENTE : COMANDA ' + @CodDoc" & CRLF
                vSQL = vSQL & "       ELSE " & CRLF
                vSQL = vSQL & "          SELECT " & CRLF
                vSQL = vSQL & "             @FlaDC     = 'C' ," & CRLF
                vSQL = vSQL & "             @Descricao = 'CREDITO - CONTA CLIENTE : COMANDA ' + @CodDoc" & CRLF
                vSQL = vSQL & "" & CRLF
                ' Unlike the blocks above, this match uses only movement type 'CXCL' and the
                ' movement number, so the entry is found even when the client, and with it
                ' @CodCtaDB, has changed.
                vSQL = vSQL & "       IF EXISTS (  " & CRLF
                vSQL = vSQL & "                    SELECT " & CRLF
                vSQL = vSQL & "                       * " & CRLF
                vSQL = vSQL & "                    FROM " & CRLF
                vSQL = vSQL & "                       FinMovFinanceiro " & CRLF
                vSQL = vSQL & "                    WHERE " & CRLF
                vSQL = vSQL & "                       TipMov    = 'CXCL'  AND " & CRLF
                vSQL = vSQL & "                       CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "                  )  " & CRLF
                vSQL = vSQL & "           UPDATE " & CRLF
                vSQL = vSQL & "              FinMovFinanceiro " & CRLF
                vSQL = vSQL & "           SET  " & CRLF
                ' The entry goes to group '09' under @CodCtaDB, the client's StCliente SeqReg, or
                ' 0 when no client matched.
                vSQL = vSQL & "              CodGrpCta       = '09' , " & CRLF
                vSQL = vSQL & "              CodCta          = @CodCtaDB , " & CRLF
                vSQL = vSQL & "              TipMov          = 'CXCL' , " & CRLF
                vSQL = vSQL & "              CodMov          = @CodMov ,  " & CRLF
                vSQL = vSQL & "              TipDoc          = 'DPIO' , " & CRLF
                vSQL = vSQL & "              Observacao      = @Descricao , " & CRLF
                vSQL = vSQL & "              DtaOpr          = @Data,  " & CRLF
                vSQL = vSQL & "              DtaEfet         = @Data,  " & CRLF
                vSQL = vSQL & "              FlaConciliado   = 1, " & CRLF
                vSQL = vSQL & "              FlaSistema      = 1, " & CRLF
                vSQL = vSQL & "              FlaDC           = @FlaDC, " & CRLF
                vSQL = vSQL & "              VlrTotal        = @VlrPend " & CRLF
                vSQL = vSQL & "           WHERE " & CRLF
                vSQL = vSQL & "              TipMov    = 'CXCL'  AND " & CRLF
                vSQL = vSQL & "              CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "        ELSE " & CRLF
                vSQL = vSQL & "           INSERT INTO FinMovFinanceiro " & CRLF
                vSQL = vSQL & "           (" & CRLF
                vSQL = vSQL & "                CodGrpCta ,      " & CRLF
                vSQL = vSQL & "                CodCta    ,      " & CRLF
                vSQL = vSQL & "                TipMov    ,      " & CRLF
                vSQL = vSQL & "                CodMov    ,      " & CRLF
                vSQL = vSQL & "                TipDoc    ,      " & CRLF
                vSQL = vSQL & "                Observacao ,     " & CRLF
                vSQL = vSQL & "                DtaOpr    ,      " & CRLF
                vSQL = vSQL & "                DtaEfet   ,      " & CRLF
                vSQL = vSQL & "                FlaConciliado ,  " & CRLF
                vSQL = vSQL & "                FlaSistema ,     " & CRLF
                vSQL = vSQL & "                FlaDC     ,      " & CRLF
                vSQL = vSQL & "                VlrTotal        " & CRLF
                vSQL = vSQL & "           ) " & CRLF
                vSQL = vSQL & "              VALUES " & CRLF
                vSQL = vSQL & "           (" & CRLF
                vSQL = vSQL & "                '09' , " & CRLF
                vSQL = vSQL & "                @CodCtaDB , " & CRLF
                vSQL = vSQL & "                'CXCL' , " & CRLF
                vSQL = vSQL & "                @CodMov ,  " & CRLF
                vSQL = vSQL & "                'DPIO' , " & CRLF
                vSQL = vSQL & "                @Descricao , " & CRLF
                vSQL = vSQL & "                @Data,  " & CRLF
                vSQL = vSQL & "                @Data,  " & CRLF
                vSQL = vSQL & "                1, " & CRLF
                vSQL = vSQL & "                1, " & CRLF
                vSQL = vSQL & "                @FlaDC, " & CRLF
                vSQL = vSQL & "                @VlrPend " & CRLF
                vSQL = vSQL & "           ) " & CRLF
                vSQL = vSQL & "       END   " & CRLF
                vSQL = vSQL & "    ELSE " & CRLF
                vSQL = vSQL & "       DELETE " & CRLF
                vSQL = vSQL & "          FinMovFinanceiro " & CRLF
                vSQL = vSQL & "       WHERE " & CRLF
                vSQL = vSQL & "          TipMov    = 'CXCL'  AND " & CRLF
                vSQL = vSQL & "          CodMov    = @CodMov" & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "" & CRLF
                ' This FETCH repeats the variable order of the first one exactly; the two lists
                ' must be changed together.
                vSQL = vSQL & "   FETCH NEXT FROM CUR_HIMVCORP INTO " & CRLF
                vSQL = vSQL & "      @TipMov     ," & CRLF
                vSQL = vSQL & "      @Data       ," & CRLF
                vSQL = vSQL & "      @CodMov     ," & CRLF
                vSQL = vSQL & "      @TipDoc     ," & CRLF
                vSQL = vSQL & "      @CodDoc     ," & CRLF
                vSQL = vSQL & "      @CodMoe     ," & CRLF
                vSQL = vSQL & "      @VlrEsta    ," & CRLF
                vSQL = vSQL & "      @VlrProd    ," & CRLF
                vSQL = vSQL & "      @NomSacado  ," & CRLF
                vSQL = vSQL & "      @TipCtaDB   ," & CRLF
                vSQL = vSQL & "      @CodGrpDB   ," & CRLF
                vSQL = vSQL & "      @CodCtaDB   ," & CRLF
                vSQL = vSQL & "      @TipCtaCR   ," & CRLF
                vSQL = vSQL & "      @CodGrpCR   ," & CRLF
                vSQL = vSQL & "      @CodCtaCR   ," & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "      @VlrGorj    ," & CRLF
                vSQL = vSQL & "      @VlrTroc    ," & CRLF
                vSQL = vSQL & "      @VlrCash    ," & CRLF
                vSQL = vSQL & "      @VlrDepo    ," & CRLF
                vSQL = vSQL & "      @VlrDolr    ," & CRLF
                vSQL = vSQL & "      @VlrCheq    ," & CRLF
                vSQL = vSQL & "      @VlrCard    ," & CRLF
                vSQL = vSQL & "      @VlrCDeb    ," & CRLF
                vSQL = vSQL & "      @VlrPend    ," & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "      @VlrCota    ," & CRLF
                vSQL = vSQL & "      @QtdParc    ," & CRLF
                vSQL = vSQL & "      @CodCtaDep  ," & CRLF
                vSQL = vSQL & "      @CodOpeCar  ," & CRLF
                vSQL = vSQL & "      @CodOpeDeb  ," & CRLF
                vSQL = vSQL & "      @FlaPagto " & CRLF
                vSQL = vSQL & "   END " & CRLF
                ' The cursor name can only be declared again on the next firing after it has been
                ' deallocated, so this line must run before the trigger ends.
                vSQL = vSQL & "DEALLOCATE CUR_HIMVCORP" & CRLF
                vSQL = vSQL & "" & CRLF
                ' After the loop @CodMov keeps the value of the last row successfully fetched,
                ' because a failed FETCH leaves the variables unchanged; a statement touching
                ' several rows therefore reports only that last SeqReg to GravaControle.
                vSQL = vSQL & "EXEC GravaControle @Identidade = @CodMov" & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "FIM:" & CRLF
                ' The whole trigger body is sent as one batch, since the trigger text ends only
                ' where the batch ends.
                gSubExecutaSQL(TmpDB, vSQL)

                ' Saving 100189 here means the trigger is recreated only when a database is below
                ' this number.
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100191"

        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                vSQL = ""
                ' SysSubEmpresa holds one row per sub-company, numbered by the identity SeqReg,
                ' with columns named for address fields and the NFE, ISS and RPS settings used
                ' elsewhere.
                vSQL = vSQL & "CREATE TABLE SysSubEmpresa "
                vSQL = vSQL & "( "
                vSQL = vSQL & "    SeqReg      int IDENTITY(1,1) NOT NULL, "
                vSQL = vSQL & "    NomEmp      varchar(40) NULL, "
                vSQL = vSQL & "    CodCGCCPF   varchar(14) NULL, "
                vSQL = vSQL & "    InsMun      varchar(20) NULL, "
                vSQL = vSQL & "    RazSoc      varchar(100) NULL, "
                vSQL = vSQL & "    EndLog      varchar(10) NULL, "
                vSQL = vSQL & "    EndNom      varchar(40) NULL, "
                vSQL = vSQL & "    EndNum      varchar(5) NULL, "
                vSQL = vSQL & "    EndCpl      varchar(20) NULL, "
                vSQL = vSQL & "    EndBai      varchar(20) NULL, "
                vSQL = vSQL & "    EndCid      varchar(20) NULL, "
                vSQL = vSQL & "    EndUF       varchar(2) NULL, "
                vSQL = vSQL & "    EndCEP      varchar(8) NULL, "
                vSQL = vSQL & "    CodSerNFE   varchar(12) NULL, "
                vSQL = vSQL & "    AliISS      money NULL, "
                vSQL = vSQL & "    ISSRetido   char(1) NULL, "
                vSQL = vSQL & "    EMailNFe    varchar(255) NULL, "
                vSQL = vSQL & "    CodUltRPS   varchar(12) NULL, "
                vSQL = vSQL & "    CONSTRAINT SysSubEmpresa_PK PRIMARY KEY CLUSTERED "
                vSQL = vSQL & "    ( "
                vSQL = vSQL & "     SeqReg ASC "
                vSQL = vSQL & "    )    "
                vSQL = vSQL & ")    "
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                ' SeqSubEmp on HICDFUNC carries the same name as the SeqSubEmp key column of
                ' HIMVRPS created next.
                vSQL = vSQL & gFunSQLCriaCampo("HICDFUNC", "SeqSubEmp", "INTEGER NULL")
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = ""
                ' HIMVRPS has one row per salon, document code, sub-company, service code and ISS
                ' rate, because all five columns form its clustered primary key; two rows
                ' differing only in ALIISS are separate entries.
                vSQL = vSQL & "CREATE TABLE HIMVRPS "
                vSQL = vSQL & "(   "
                vSQL = vSQL & "   SALAO CHAR(2) NOT NULL, "
                vSQL = vSQL & "   CODIGO CHAR(7) NOT NULL, "
                vSQL = vSQL & "   SeqSubEmp INTEGER NOT NULL, "
                vSQL = vSQL & "   CODSER CHAR(5) NOT NULL,  "
                vSQL = vSQL & "   ALIISS MONEY NOT NULL,  "
                vSQL = vSQL & "   SERRPS CHAR(5) NULL,  "
                vSQL = vSQL & "   CODRPS CHAR(12) NULL, "
                vSQL = vSQL & "   DATRPS datetime,  "
                vSQL = vSQL & "   VALOR MONEY NULL, "
                vSQL = vSQL & "   VALOR_ALT MONEY NULL, "
                vSQL = vSQL & "   CONSTRAINT HIMVRPS_PK PRIMARY KEY CLUSTERED "
                vSQL = vSQL & "   ( "
                vSQL = vSQL & "       SALAO ASC, "
                vSQL = vSQL & "       CODIGO ASC, "
                vSQL = vSQL & "       SeqSubEmp ASC, "
                vSQL = vSQL & "       CODSER ASC,  "
                vSQL = vSQL & "       ALIISS ASC "
                vSQL = vSQL & "   ) "
                vSQL = vSQL & ") "
                gSubExecutaSQL(TmpDB, vSQL)
                ' The function is dropped before being recreated because CREATE FUNCTION fails
                ' when the name exists; the drop errors harmlessly on a database that never had
                ' it.
                vSQL = "DROP FUNCTION FunPegaServNFE"
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = ""
                ' FunPegaServNFE returns, for one salon and document, the distinct group
                ' descriptions of its items whose service code and ISS rate equal the arguments,
                ' joined with '|'. Items whose group is "Corte" and "Cor" give "Corte|Cor".
                vSQL = vSQL & "CREATE FUNCTION FunPegaServNFE (@SALAO CHAR(2), @CODIGO CHAR(7), @CodSerNFE CHAR(10), @ISS MONEY)" & CRLF
                vSQL = vSQL & "RETURNS VARCHAR(1000) AS " & CRLF
                vSQL = vSQL & "BEGIN    " & CRLF
                vSQL = vSQL & "   DECLARE @Descr varchar(1000)" & CRLF
                vSQL = vSQL & "   DECLARE @DescItem varchar(255)" & CRLF
                vSQL = vSQL & "   DECLARE SelDescItem CURSOR FOR " & CRLF
                vSQL = vSQL & "       SELECT DISTINCT " & CRLF
                vSQL = vSQL & "         E.DesGrp " & CRLF
                vSQL = vSQL & "       FROM " & CRLF
                vSQL = vSQL & "          HIMVITEM A " & CRLF
                vSQL = vSQL & "          LEFT JOIN HICADSRV D ON D.CODIGO = A.SERV " & CRLF
                vSQL = vSQL & "          LEFT JOIN TabGrpElradex E ON E.CODGRP = D.CodGrp " & CRLF
                ' The join to SYSEMPRESA always picks row SeqReg 1, whose code and rate serve as
                ' the fallback for any group with no code or rate of its own.
                vSQL = vSQL & "          LEFT JOIN SYSEMPRESA G  ON G.SeqReg = 1   " & CRLF
                vSQL = vSQL & "       WHERE " & CRLF
                vSQL = vSQL & "          A.SALAO = @SALAO AND " & CRLF
                vSQL = vSQL & "          A.CODIGO = @CODIGO AND " & CRLF
                ' COALESCE lets a group's own CodSerNFE and AliISS take precedence; only when the
                ' group value is NULL is the company default compared with the argument.
                vSQL = vSQL & "          COALESCE(E.CodSerNFE, G.CodSerNFE) = @CodSerNFE AND " & CRLF
                vSQL = vSQL & "          COALESCE(E.AliISS, G.AliISS) = @ISS" & CRLF
                vSQL = vSQL & "   OPEN SelDescItem" & CRLF
                vSQL = vSQL & "   FETCH NEXT FROM SelDescItem INTO @DescItem" & CRLF
                vSQL = vSQL & "   WHILE (@@FETCH_STATUS <> -1)" & CRLF
                vSQL = vSQL & "       BEGIN " & CRLF
                ' Each description is appended only if the combined text stays below 1000 bytes,
                ' so the result never overflows the varchar(1000) return value; a description that
                ' would push it past the limit is left out while later, shorter ones can still be
                ' added.
                vSQL = vSQL & "       IF DATALENGTH(RTRIM(COALESCE(@Descr,'')) + '|' + RTRIM(COALESCE(@DescItem,''))) < 1000" & CRLF
                ' Each description is prefixed with '|', so after two items the text reads
                ' "|Corte|Cor" and the leading separator is removed below.
                vSQL = vSQL & "          SELECT @Descr = RTRIM(COALESCE(@Descr,'')) + '|' + RTRIM(COALESCE(@DescItem,''))" & CRLF
                vSQL = vSQL & "       FETCH NEXT FROM SelDescItem INTO @DescItem " & CRLF
                vSQL = vSQL & "       END " & CRLF
                vSQL = vSQL & "   DEALLOCATE SelDescItem" & CRLF
                ' Removing the first character drops the leading '|'. When no item matched, @Descr
                ' was never assigned and the function returns NULL.
                vSQL = vSQL & "   IF DATALENGTH(@Descr) > 1 " & CRLF
                vSQL = vSQL & "      SELECT @Descr = SUBSTRING(@Descr,2,1000)" & CRLF
                vSQL = vSQL & "   RETURN (@Descr)" & CRLF
                vSQL = vSQL & "END" & CRLF
                gSubExecutaSQL(TmpDB, vSQL)

                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100195"

        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                vSQL = ""
                ' The two client columns are sent in separate calls, so a failure adding one does
                ' not keep the other from being sent.
                vSQL = vSQL & gFunSQLCriaCampo("StCliente", "TEL_CEL", "varchar(50) NULL")
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                vSQL = vSQL & gFunSQLCriaCampo("StCliente", "COD_CLI_REF", "char(8) NULL")
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100196"
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
            ' SENHA_CRYPT is added first so that the UPDATE statements built below have a column
            ' to fill.
            vSQL = "ALTER TABLE HICDFUNC ADD SENHA_CRYPT char(24) NULL "
            gSubExecutaSQL(TmpDB, vSQL)
            Dim dtsTMP As SqlDataReader = Nothing : Dim vSQLAtu As String = ""
            ' Every HICDFUNC row is read once to compute its encrypted password with Crypt and
            ' gWordCrypt; the updates are collected as text instead of being sent during the read.
            vSQL = "SELECT * FROM HICDFUNC "
            If gSubOpenDynaset(TmpDB, vSQL, dtsTMP) = True Then
                While dtsTMP.Read
                    ' One UPDATE per employee is appended, keyed by SALAO and CODIGO, so the whole
                    ' conversion reaches the server as a single batch.
                    vSQLAtu = vSQLAtu + "UPDATE HICDFUNC " + _
                                     "SET SENHA_CRYPT = '" + Crypt(gFunMostra(dtsTMP, "SENHA", ""), gWordCrypt) + "' " + _
                                     "WHERE SALAO = '" + gFunMostra(dtsTMP, "SALAO", "") + "' AND " + _
                                     "CODIGO = '" + gFunMostra(dtsTMP, "CODIGO", "") + "' "
                End While
                ' The reader is closed before the batch is sent because a SqlConnection cannot run
                ' another command while a data reader is open on it.
                dtsTMP.Close()
            End If
            ' An empty HICDFUNC produces no statements, and the empty batch is not sent.
            If vSQLAtu <> "" Then
                gSubExecutaSQL(TmpDB, vSQLAtu)
            End If
            Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
            TmpDB.Close()
            End If
        End If

        vSQL = ""
        ' This step sits after step 100196 and runs right after it, while the stored version is
        ' still 100196 at most; numbered below it, it would always find the version past it.
        vVersao = "100196"

        If gFunPegaParametro("gVersaoDBSalao", "000000") <= vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                vSQL = ""
                ' HICDCARGO is a new lookup table numbered by the identity SeqReg, with a name and
                ' an ordering column.
                vSQL = vSQL & "CREATE TABLE HICDCARGO ( "
                vSQL = vSQL & "    SeqReg int IDENTITY(1,1) NOT NULL, "
                vSQL = vSQL & "    NomCar varchar(20), "
                vSQL = vSQL & "    CodOrd INTEGER NULL, "
                vSQL = vSQL & "    CONSTRAINT [PK_HICDCARGO] PRIMARY KEY CLUSTERED  "
                vSQL = vSQL & "   ( "
                vSQL = vSQL & vbTab & "    SeqReg ASC "
                vSQL = vSQL & "   ) "
                vSQL = vSQL & ")  "
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                ' SeqRegCar on HICDFUNC and FlaComanda on AgeCliente are added together in one
                ' batch.
                vSQL = vSQL & gFunSQLCriaCampo("HICDFUNC", "SeqRegCar", "INTEGER NULL")
                vSQL = vSQL & gFunSQLCriaCampo("AgeCliente", "FlaComanda", "INTEGER NULL")
                gSubExecutaSQL(TmpDB, vSQL)


                ' Three menu entries are inserted with fixed SeqReg values 2015, 2095 and 2045,
                ' which step 100217 later places under hierarchy code '002002' and renames.
                vSQL = "INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) " & _
                       "VALUES (2015, '   Tabela Cargos', 'TABCAR') "
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = "INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) " & _
                       "VALUES (2095, '   Tabela Conta Corrente', 'TABCTA') "
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = "INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) " & _
                       "VALUES (2045, '   Tabela Familia Produto', 'TABFAM') "
                gSubExecutaSQL(TmpDB, vSQL)

                ' SQL Server refuses ALTER COLUMN on a column used by an index, so the index is
                ' dropped, the column widened to char(4), and the index recreated under the same
                ' name.
                vSQL = "DROP INDEX TabGrpElradex.CODGRP "
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = "ALTER TABLE TabGrpElradex ALTER COLUMN CodGrp char(4) NULL "
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = "CREATE INDEX CODGRP ON TabGrpElradex (CODGRP)"
                gSubExecutaSQL(TmpDB, vSQL)

                ' HICADSRV gets the same drop, widen and recreate treatment, keeping CodGrp the
                ' same width in both tables.
                vSQL = "DROP INDEX HICADSRV.CODGRP "
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = "ALTER TABLE HICADSRV ALTER COLUMN CodGrp char(4) NULL "
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = "CREATE INDEX CODGRP ON HICADSRV (CODGRP)"
                gSubExecutaSQL(TmpDB, vSQL)

                ' A primary key column cannot be altered while the key exists, so PK_HIFUNCSER is
                ' dropped, CodPrd widened, and the key rebuilt on Salao, Codigo and CodPrd; the
                ' tab characters inside the statement are plain white space to the server.
                vSQL = "ALTER TABLE HIFUNSER DROP CONSTRAINT PK_HIFUNCSER "
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = "ALTER TABLE HIFUNSER ALTER COLUMN CodPrd char(4) NOT NULL "
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = "ALTER TABLE HIFUNSER ADD CONSTRAINT PK_HIFUNCSER PRIMARY KEY CLUSTERED (" & vbTab & "Salao ASC," & vbTab & "Codigo ASC," & vbTab & "CodPrd ASC) "
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = "ALTER TABLE StOrdSrv ALTER COLUMN CodGrp char(4) NULL  "
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = "ALTER TABLE TabGrpElradex ALTER COLUMN CodPrd char(4) NULL "
                gSubExecutaSQL(TmpDB, vSQL)

                ' The old CODIGO2 index is dropped before ABREV is altered, and a new index
                ' NDX_ABREV on SALAO and ABREV is created in its place.
                vSQL = "DROP INDEX HICDFUNC.CODIGO2 "
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = "ALTER TABLE HICDFUNC ALTER COLUMN ABREV char(8) NOT NULL "
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = "CREATE INDEX NDX_ABREV ON HICDFUNC (SALAO,ABREV)"
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = "ALTER TABLE HICDFUNC ALTER COLUMN SENHA char(8) NULL "
                gSubExecutaSQL(TmpDB, vSQL)

                ' Employees not marked 'P' get FlagProf 'A', with a NULL FlagProf counted as not
                ' 'P'. Rows whose CodEquipe is '000' or NULL keep their value, since NULL <> '000'
                ' is not true.
                vSQL = "UPDATE HICDFUNC SET FlagProf = 'A' WHERE COALESCE(FlagProf,'') <> 'P' AND CodEquipe <> '000' "
                gSubExecutaSQL(TmpDB, vSQL)
                ' This step saves 100196 again, the same number as the step before it; it is step
                ' 100197 that moves the saved number past both.
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100197"

        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                vSQL = ""
                ' Each table gets the same audit set: user code, user name and date for creation
                ' (_Add) and alteration (_Alt), plus DtaCxa on HIMVCORP. HIMVPAGT also gets a _Bai
                ' set. All are nullable, so existing rows stay valid.
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCORP", "CodUsuCxa_Add", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCORP", "NomUsuCxa_Add", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCORP", "DtaAdd", "datetime NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCORP", "CodUsuCxa_Alt", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCORP", "NomUsuCxa_Alt", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCORP", "DtaAlt", "datetime NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCORP", "DtaCxa", "datetime NULL")

                vSQL = vSQL & gFunSQLCriaCampo("AgeCliente", "CodUsuCxa_Add", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("AgeCliente", "NomUsuCxa_Add", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("AgeCliente", "DtaAdd", "datetime NULL")
                vSQL = vSQL & gFunSQLCriaCampo("AgeCliente", "CodUsuCxa_Alt", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("AgeCliente", "NomUsuCxa_Alt", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("AgeCliente", "DtaAlt", "datetime NULL")

                vSQL = vSQL & gFunSQLCriaCampo("HIMVPAGT", "CodUsuCxa_Add", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVPAGT", "NomUsuCxa_Add", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVPAGT", "DtaAdd", "datetime NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVPAGT", "CodUsuCxa_Alt", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVPAGT", "NomUsuCxa_Alt", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVPAGT", "DtaAlt", "datetime NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVPAGT", "CodUsuCxa_Bai", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVPAGT", "NomUsuCxa_Bai", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVPAGT", "DtaBai", "datetime NULL")

                vSQL = vSQL & gFunSQLCriaCampo("HIMVCART", "CodUsuCxa_Add", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCART", "NomUsuCxa_Add", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCART", "DtaAdd", "datetime NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCART", "CodUsuCxa_Alt", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCART", "NomUsuCxa_Alt", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVCART", "DtaAlt", "datetime NULL")

                vSQL = vSQL & gFunSQLCriaCampo("HICaixinha", "CodUsuCxa_Add", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HICaixinha", "NomUsuCxa_Add", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HICaixinha", "DtaAdd", "datetime NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HICaixinha", "CodUsuCxa_Alt", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HICaixinha", "NomUsuCxa_Alt", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HICaixinha", "DtaAlt", "datetime NULL")

                gSubExecutaSQL(TmpDB, vSQL)

                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100198"

        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                vSQL = ""
                ' StMovItemDpi receives the same audit columns as HIMVCORP in step 100197,
                ' including DtaCxa.
                vSQL = vSQL & gFunSQLCriaCampo("StMovItemDpi", "CodUsuCxa_Add", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("StMovItemDpi", "NomUsuCxa_Add", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("StMovItemDpi", "DtaAdd", "datetime NULL")
                vSQL = vSQL & gFunSQLCriaCampo("StMovItemDpi", "CodUsuCxa_Alt", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("StMovItemDpi", "NomUsuCxa_Alt", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("StMovItemDpi", "DtaAlt", "datetime NULL")
                vSQL = vSQL & gFunSQLCriaCampo("StMovItemDpi", "DtaCxa", "datetime NULL")
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100201"

        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                vSQL = ""
                ' Discount columns are added for employees, item rows and the user who granted a
                ' discount; all are nullable.
                vSQL = vSQL & gFunSQLCriaCampo("HICDFUNC", "PerDesPro", "money NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HICDFUNC", "PerDesSer", "money NULL")
                vSQL = vSQL & gFunSQLCriaCampo("StMovItemDpi", "NomUsuCxa_Des", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("StMovItemDpi", "CodUsuCxa_Des", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVITEM", "NomUsuCxa_Des", "VARCHAR(20) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVITEM", "CodUsuCxa_Des", "CHAR(3) NULL")
                vSQL = vSQL & gFunSQLCriaCampo("HIMVITEM", "VALOR_DESC", "MONEY NULL")
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                ' gFunArredondaSalao rounds a money value to two places, or, when @gParArred is
                ' not zero, snaps the cents to a multiple of five using the second decimal digit.
                vSQL = vSQL & " CREATE FUNCTION [dbo].[gFunArredondaSalao] ( @Valor money, @gParArred money) "
                vSQL = vSQL & " RETURNS money "
                vSQL = vSQL & " AS  "
                vSQL = vSQL & " BEGIN "
                vSQL = vSQL & " DECLARE "
                vSQL = vSQL & "    @Valor_int char(20), "
                vSQL = vSQL & "    @Valor_dec char(4), "
                vSQL = vSQL & "    @Valor_dec_num money, "
                vSQL = vSQL & "    @Temp char(20), "
                vSQL = vSQL & "    @Valor_ret money "
                vSQL = vSQL & " "
                ' With the parameter at 0 the value is rounded normally to two places, so 12.345
                ' gives 12.35.
                vSQL = vSQL & " IF @gParArred = 0 "
                vSQL = vSQL & "    BEGIN "
                vSQL = vSQL & "    SELECT @Valor_ret = ROUND(@Valor,2) "
                vSQL = vSQL & "    END "
                vSQL = vSQL & " ELSE  "
                vSQL = vSQL & "    BEGIN  "
                ' Conversion style 2 writes money with four decimal places and no thousands
                ' separators, so 12.3456 becomes "12.3456" and the text splits cleanly at the
                ' decimal point.
                vSQL = vSQL & "    SELECT @Temp = CONVERT(char(20), @Valor, 2) "
                ' @Valor_int takes the digits before the point ("12") and @Valor_dec the four
                ' digits after it ("3456"); the third and fourth decimals are never used.
                vSQL = vSQL & "    SELECT @Valor_int = SUBSTRING(@Temp, 1, charindex('.', @Temp)-1) "
                vSQL = vSQL & "    SELECT @Valor_dec = SUBSTRING(@Temp, charindex('.', @Temp)+1, 10) "
                ' The second decimal digit decides the cents: 7 to 9 rounds up to the next ten
                ' (12.38 gives 40 cents), 3 to 6 gives five (12.34 gives 35 cents), 0 to 2 drops
                ' to the ten (12.32 gives 30 cents). At 12.98 the up branch gives 100 cents, which
                ' adds a whole unit for 13.00.
                vSQL = vSQL & "    IF convert(int,substring(@Valor_dec,2,1)) >= 7  "
                vSQL = vSQL & "       SELECT @Valor_dec_num = (convert(int, substring(@Valor_dec,1,1))+1) * 10  "
                vSQL = vSQL & "    ELSE IF convert(int,substring(@Valor_dec,2,1)) >= 3 AND  convert(int,substring(@Valor_dec,2,1)) < 7 "
                vSQL = vSQL & "       SELECT @Valor_dec_num = (convert(int, substring(@Valor_dec,1,1)) * 10) + 5 "
                vSQL = vSQL & "    ELSE "
                vSQL = vSQL & "       SELECT @Valor_dec_num = (convert(int, substring(@Valor_dec,1,1)) * 10) "
                ' The integer part is converted back to money and the cents, divided by 100, added
                ' to it: "12" and 35 give 12.35.
                vSQL = vSQL & "    SELECT @Valor_ret = convert(money, @Valor_int) + @Valor_dec_num / 100 "
                vSQL = vSQL & "    END "
                vSQL = vSQL & "    RETURN(@Valor_ret) "
                vSQL = vSQL & " END "
                gSubExecutaSQL(TmpDB, vSQL)

                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100203"

        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                ' The procedure is dropped first because CREATE PROCEDURE fails when the name
                ' exists; the drop errors harmlessly on a database that never had it.
                vSQL = "DROP PROCEDURE [dbo].[RateiaPagto]"
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                ' RateiaPagto spreads one payment across every HIMVCORP row of the salon whose
                ' COD_PAG names the origin document. Child rows get their share of the total and
                ' of each payment kind, and the origin row receives what is left, so the shares
                ' always add up to the totals passed in. Each UPDATE of HIMVCORP fires
                ' HIMVCORPUpd, which recomputes the financial entries for the rows touched.
                vSQL = vSQL & CRLF & "CREATE PROCEDURE [dbo].[RateiaPagto] "
                vSQL = vSQL & CRLF & "   @CodDemOrig     char(10),"
                vSQL = vSQL & CRLF & "   @CodSalOrig     char(3),"
                vSQL = vSQL & CRLF & "   @VlrTotCheque   MONEY ,"
                vSQL = vSQL & CRLF & "   @VlrTotCash     MONEY ,"
                vSQL = vSQL & CRLF & "   @VlrTotCard     MONEY , "
                vSQL = vSQL & CRLF & "   @VlrTotCardDeb  MONEY , "
                ' Deposit is the only argument with a default; a caller that omits it passes 0
                ' rather than NULL, so the deposit block below still runs and stores zero shares
                ' on every row.
                vSQL = vSQL & CRLF & "   @VlrTotDeposito MONEY = 0,"
                vSQL = vSQL & CRLF & "   @VlrTotPend     MONEY , "
                vSQL = vSQL & CRLF & "   @FlaCartao      INT, "
                vSQL = vSQL & CRLF & "   @CodOpeChqEle   INT, "
                vSQL = vSQL & CRLF & "   @CodOpeCard     INT, "
                vSQL = vSQL & CRLF & "   @CodCtaDep      INT, "
                vSQL = vSQL & CRLF & "   @QtdPrest       INT "
                vSQL = vSQL & CRLF & "AS "
                vSQL = vSQL & CRLF & "DECLARE "
                vSQL = vSQL & CRLF & "   @CODIGO       char(10),"
                vSQL = vSQL & CRLF & "   @VlrTotElradex MONEY ,"
                vSQL = vSQL & CRLF & "   @VlrParcela   MONEY ,"
                vSQL = vSQL & CRLF & "   @VlrSoma      MONEY ,"
                vSQL = vSQL & CRLF & "   @VlrTotPago   MONEY "
                vSQL = vSQL & CRLF & ""
                ' @VlrTotPago is the sum of all payment kinds with each NULL counted as 0, pending
                ' value included, and it is the divisor of every share computed below.
                vSQL = vSQL & CRLF & "SELECT  "
                vSQL = vSQL & CRLF & "   @VlrTotElradex = COALESCE(VLTOTAL, 0) , "
                vSQL = vSQL & CRLF & "   @VlrTotPago   = COALESCE(@VlrTotCheque, 0) + "
                vSQL = vSQL & CRLF & "                   COALESCE(@VlrTotCash, 0) + "
                vSQL = vSQL & CRLF & "                   COALESCE(@VlrTotCard, 0) + "
                vSQL = vSQL & CRLF & "                   COALESCE(@VlrTotCardDeb, 0) + "
                vSQL = vSQL & CRLF & "                   COALESCE(@VlrTotDeposito, 0) + "
                vSQL = vSQL & CRLF & "                   COALESCE(@VlrTotPend , 0)"
                vSQL = vSQL & CRLF & "FROM "
                vSQL = vSQL & CRLF & "   HIMVCORP "
                vSQL = vSQL & CRLF & "WHERE "
                vSQL = vSQL & CRLF & "   SALAO  = @CodSalOrig AND"
                vSQL = vSQL & CRLF & "   CODIGO = @CodDemOrig"
                vSQL = vSQL & CRLF & ""
                ' A zero total ends the procedure before any row changes, which also keeps the
                ' share formulas from dividing by zero.
                vSQL = vSQL & CRLF & "IF @VlrTotPago = 0 "
                vSQL = vSQL & CRLF & "   GOTO FIM"
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "/********************************************************"
                vSQL = vSQL & CRLF & "  RATEIA O TOTAL PAGO"
                vSQL = vSQL & CRLF & "********************************************************/"
                vSQL = vSQL & CRLF & "SELECT"
                vSQL = vSQL & CRLF & "   @VlrSoma = 0 "
                vSQL = vSQL & CRLF & ""
                ' The cursor lists the child documents of the origin in the same salon; it is
                ' redeclared under the same name in each block below, after being deallocated.
                vSQL = vSQL & CRLF & "DECLARE CurHIMVCORP CURSOR"
                vSQL = vSQL & CRLF & "  FOR SELECT CODIGO from HIMVCORP WHERE COD_PAG = @CodDemOrig AND SALAO = @CodSalOrig"
                vSQL = vSQL & CRLF & "  OPEN CurHIMVCORP"
                vSQL = vSQL & CRLF & "  FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & "  WHILE (@@FETCH_STATUS <> -1)"
                vSQL = vSQL & CRLF & "     BEGIN"
                vSQL = vSQL & CRLF & "     SELECT "
                ' Because @VlrTotPago appears both above and below the line, the share for the
                ' paid total reduces to the child's own VLTOTAL rounded to two places.
                vSQL = vSQL & CRLF & "        @VlrParcela = ROUND((@VlrTotPago * VLTOTAL / @VlrTotPago), 2)"
                vSQL = vSQL & CRLF & "     FROM "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     WHERE "
                vSQL = vSQL & CRLF & "        SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "        CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "     UPDATE "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     SET "
                ' Clearing every Mult column makes HIMVCORPUpd fall back to the plain VlrPag
                ' columns for this row, which the blocks below fill with its shares.
                vSQL = vSQL & CRLF & "        FlaPagMult      = NULL, "
                vSQL = vSQL & CRLF & "        FlaChqEle       = @FlaCartao , "
                vSQL = vSQL & CRLF & "        CodOpeChqEle    = @CodOpeChqEle , "
                vSQL = vSQL & CRLF & "        CodOpeCard      = @CodOpeCard , "
                vSQL = vSQL & CRLF & "        QtdPrest        = @QtdPrest , "
                vSQL = vSQL & CRLF & "        CodCtaDep       = @CodCtaDep, "
                vSQL = vSQL & CRLF & "        MultVlrPagCash  = NULL ,"
                vSQL = vSQL & CRLF & "        MultVlrPagCheq  = NULL ,"
                vSQL = vSQL & CRLF & "        MultVlrPagCard  = NULL ,"
                vSQL = vSQL & CRLF & "        MultVlrPagCardDeb  = NULL ,"
                vSQL = vSQL & CRLF & "        MultVlrPagPend  = NULL ,"
                vSQL = vSQL & CRLF & "        MultVlrPagDolr  = NULL ,"
                vSQL = vSQL & CRLF & "        MultVlrPagTotal = NULL ,"
                vSQL = vSQL & CRLF & "        MultVlrSubTotal = NULL ,"
                vSQL = vSQL & CRLF & "        SubTotal        = @VlrParcela ,"
                ' Style 8 writes the time as hh:mi:ss, and char(5) keeps only hh:mi.
                vSQL = vSQL & CRLF & "        HOR_SAI         = CONVERT(char(5), GETDATE(), 8),"
                vSQL = vSQL & CRLF & "        VlPago          = @VlrParcela,"
                vSQL = vSQL & CRLF & "        Moeda           = 'X' "
                vSQL = vSQL & CRLF & "     FROM "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     WHERE "
                vSQL = vSQL & CRLF & "        SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "        CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & "     "
                vSQL = vSQL & CRLF & "     SELECT @VlrSoma = @VlrSoma + @VlrParcela"
                vSQL = vSQL & CRLF & " "
                vSQL = vSQL & CRLF & "     FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "  END"
                ' After the loop the origin row takes the remainder: with 150 paid and children of
                ' 40 and 60, the origin's VlPago is 50.
                vSQL = vSQL & CRLF & "  UPDATE "
                vSQL = vSQL & CRLF & "     HIMVCORP "
                vSQL = vSQL & CRLF & "  SET "
                vSQL = vSQL & CRLF & "     VlPago          = @VlrTotPago - @VlrSoma, "
                vSQL = vSQL & CRLF & "     CodOpeChqEle    = @CodOpeChqEle, "
                vSQL = vSQL & CRLF & "     CodOpeCard      = @CodOpeCard , "
                vSQL = vSQL & CRLF & "     FlaChqEle       = @FlaCartao ,"
                vSQL = vSQL & CRLF & "     CodCtaDep       = @CodCtaDep "
                vSQL = vSQL & CRLF & "  FROM "
                vSQL = vSQL & CRLF & "     HIMVCORP "
                vSQL = vSQL & CRLF & "  WHERE "
                vSQL = vSQL & CRLF & "     SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "     CODIGO = @CodDemOrig "
                ' Deallocating frees the cursor name so the cheque block can declare it again.
                vSQL = vSQL & CRLF & "DEALLOCATE CurHIMVCORP"
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "/********************************************************"
                vSQL = vSQL & CRLF & "  RATEIA PAGAMENTO EM CHEQUE"
                vSQL = vSQL & CRLF & "********************************************************/"
                ' A NULL cheque total means no cheque was used; any other value, zero included, is
                ' spread in proportion to each child's VLTOTAL over the total paid. With 10 in
                ' cheques, 30 paid and two children of 10, each child gets 3.33 and the origin the
                ' remaining 3.34, so rounding never loses a cent.
                vSQL = vSQL & CRLF & "IF @VlrTotCheque IS NOT NULL"
                vSQL = vSQL & CRLF & "   BEGIN "
                vSQL = vSQL & CRLF & "   SELECT"
                vSQL = vSQL & CRLF & "      @VlrSoma = 0 "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "   DECLARE CurHIMVCORP CURSOR"
                vSQL = vSQL & CRLF & "     FOR SELECT CODIGO from HIMVCORP WHERE COD_PAG = @CodDemOrig AND SALAO = @CodSalOrig"
                vSQL = vSQL & CRLF & "     OPEN CurHIMVCORP"
                vSQL = vSQL & CRLF & "     FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & "     WHILE (@@FETCH_STATUS <> -1)"
                vSQL = vSQL & CRLF & "        BEGIN"
                vSQL = vSQL & CRLF & "        SELECT "
                vSQL = vSQL & CRLF & "           @VlrParcela = ROUND((@VlrTotCheque * VLTOTAL / @VlrTotPago), 2)"
                vSQL = vSQL & CRLF & "        FROM "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        WHERE "
                vSQL = vSQL & CRLF & "           SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "           CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "        UPDATE "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        SET "
                vSQL = vSQL & CRLF & "           VlrPagCheq = @VlrParcela"
                vSQL = vSQL & CRLF & "        FROM "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        WHERE "
                vSQL = vSQL & CRLF & "           SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "           CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & "     "
                vSQL = vSQL & CRLF & "        SELECT @VlrSoma = @VlrSoma + @VlrParcela"
                vSQL = vSQL & CRLF & " "
                vSQL = vSQL & CRLF & "        FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "     END"
                vSQL = vSQL & CRLF & "     UPDATE "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     SET "
                vSQL = vSQL & CRLF & "        VlrPagCheq = @VlrTotCheque - @VlrSoma"
                vSQL = vSQL & CRLF & "     FROM "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     WHERE "
                vSQL = vSQL & CRLF & "        SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "        CODIGO = @CodDemOrig "
                vSQL = vSQL & CRLF & "   DEALLOCATE CurHIMVCORP"
                vSQL = vSQL & CRLF & "   END "
                ' When no cheque total was given, every child's cheque share is set to 0; the
                ' origin row's own value is left as it was.
                vSQL = vSQL & CRLF & "ELSE "
                vSQL = vSQL & CRLF & "   UPDATE "
                vSQL = vSQL & CRLF & "      HIMVCORP "
                vSQL = vSQL & CRLF & "   SET "
                vSQL = vSQL & CRLF & "      VlrPagCheq = 0"
                vSQL = vSQL & CRLF & "   WHERE "
                vSQL = vSQL & CRLF & "      COD_PAG = @CodDemOrig AND "
                vSQL = vSQL & CRLF & "      SALAO   = @CodSalOrig   "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "/********************************************************"
                vSQL = vSQL & CRLF & "  RATEIA PAGAMENTO EM CASH"
                vSQL = vSQL & CRLF & "********************************************************/"
                ' Cash is split the same way: with 90 in cash, 150 paid and children of 40 and 60,
                ' the children get 24.00 and 36.00 and the origin keeps 30.00.
                vSQL = vSQL & CRLF & "IF @VlrTotCash IS NOT NULL"
                vSQL = vSQL & CRLF & "   BEGIN "
                vSQL = vSQL & CRLF & "   SELECT"
                vSQL = vSQL & CRLF & "      @VlrSoma = 0 "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "   DECLARE CurHIMVCORP CURSOR"
                vSQL = vSQL & CRLF & "     FOR SELECT CODIGO from HIMVCORP WHERE COD_PAG = @CodDemOrig AND SALAO = @CodSalOrig"
                vSQL = vSQL & CRLF & "     OPEN CurHIMVCORP"
                vSQL = vSQL & CRLF & "     FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & "     WHILE (@@FETCH_STATUS <> -1)"
                vSQL = vSQL & CRLF & "        BEGIN"
                vSQL = vSQL & CRLF & "        SELECT "
                vSQL = vSQL & CRLF & "           @VlrParcela = ROUND((@VlrTotCash * VLTOTAL / @VlrTotPago), 2)"
                vSQL = vSQL & CRLF & "        FROM "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        WHERE "
                vSQL = vSQL & CRLF & "           SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "           CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "        UPDATE "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        SET "
                vSQL = vSQL & CRLF & "           VlrPagCash = @VlrParcela"
                vSQL = vSQL & CRLF & "        FROM "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        WHERE "
                vSQL = vSQL & CRLF & "           SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "           CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & "     "
                vSQL = vSQL & CRLF & "        SELECT @VlrSoma = @VlrSoma + @VlrParcela"
                vSQL = vSQL & CRLF & " "
                vSQL = vSQL & CRLF & "        FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "     END"
                vSQL = vSQL & CRLF & "     UPDATE "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     SET "
                vSQL = vSQL & CRLF & "        VlrPagCash = @VlrTotCash - @VlrSoma"
                vSQL = vSQL & CRLF & "     FROM "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     WHERE "
                vSQL = vSQL & CRLF & "        SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "        CODIGO = @CodDemOrig "
                vSQL = vSQL & CRLF & "   DEALLOCATE CurHIMVCORP"
                vSQL = vSQL & CRLF & "   END "
                vSQL = vSQL & CRLF & "ELSE "
                vSQL = vSQL & CRLF & "   UPDATE "
                vSQL = vSQL & CRLF & "      HIMVCORP "
                vSQL = vSQL & CRLF & "   SET "
                vSQL = vSQL & CRLF & "      VlrPagCash = 0"
                vSQL = vSQL & CRLF & "   WHERE "
                vSQL = vSQL & CRLF & "      COD_PAG = @CodDemOrig AND "
                vSQL = vSQL & CRLF & "      SALAO   = @CodSalOrig   "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "/********************************************************"
                vSQL = vSQL & CRLF & "  RATEIA PAGAMENTO EM CARTAO"
                vSQL = vSQL & CRLF & "********************************************************/"
                ' Credit card totals are split by the same rule, with rounding leftovers landing
                ' on the origin row.
                vSQL = vSQL & CRLF & "IF @VlrTotCard IS NOT NULL"
                vSQL = vSQL & CRLF & "   BEGIN "
                vSQL = vSQL & CRLF & "   SELECT"
                vSQL = vSQL & CRLF & "      @VlrSoma = 0 "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "   DECLARE CurHIMVCORP CURSOR"
                vSQL = vSQL & CRLF & "     FOR SELECT CODIGO from HIMVCORP WHERE COD_PAG = @CodDemOrig AND SALAO = @CodSalOrig"
                vSQL = vSQL & CRLF & "     OPEN CurHIMVCORP"
                vSQL = vSQL & CRLF & "     FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & "     WHILE (@@FETCH_STATUS <> -1)"
                vSQL = vSQL & CRLF & "        BEGIN"
                vSQL = vSQL & CRLF & "        SELECT "
                vSQL = vSQL & CRLF & "           @VlrParcela = ROUND((@VlrTotCard * VLTOTAL / @VlrTotPago), 2)"
                vSQL = vSQL & CRLF & "        FROM "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        WHERE "
                vSQL = vSQL & CRLF & "           SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "           CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "        UPDATE "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        SET "
                vSQL = vSQL & CRLF & "           VlrPagCard = @VlrParcela"
                vSQL = vSQL & CRLF & "        FROM "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        WHERE "
                vSQL = vSQL & CRLF & "           SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "           CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & "     "
                vSQL = vSQL & CRLF & "        SELECT @VlrSoma = @VlrSoma + @VlrParcela"
                vSQL = vSQL & CRLF & " "
                vSQL = vSQL & CRLF & "        FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & "     END"
                vSQL = vSQL & CRLF & "     UPDATE "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     SET "
                vSQL = vSQL & CRLF & "        VlrPagCard = @VlrTotCard - @VlrSoma"
                vSQL = vSQL & CRLF & "     FROM "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     WHERE "
                vSQL = vSQL & CRLF & "        SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "        CODIGO = @CodDemOrig "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "   DEALLOCATE CurHIMVCORP"
                vSQL = vSQL & CRLF & "   END "
                vSQL = vSQL & CRLF & "ELSE "
                vSQL = vSQL & CRLF & "   UPDATE "
                vSQL = vSQL & CRLF & "      HIMVCORP "
                vSQL = vSQL & CRLF & "   SET "
                vSQL = vSQL & CRLF & "      VlrPagCard = 0"
                vSQL = vSQL & CRLF & "   WHERE "
                vSQL = vSQL & CRLF & "      COD_PAG = @CodDemOrig AND "
                vSQL = vSQL & CRLF & "      SALAO   = @CodSalOrig   "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "/********************************************************"
                vSQL = vSQL & CRLF & "  RATEIA PAGAMENTO EM CARTAO DE DEBITO "
                vSQL = vSQL & CRLF & "********************************************************/"
                ' Debit card totals follow the same proportional split and remainder rule.
                vSQL = vSQL & CRLF & "IF @VlrTotCardDeb IS NOT NULL"
                vSQL = vSQL & CRLF & "   BEGIN "
                vSQL = vSQL & CRLF & "   SELECT"
                vSQL = vSQL & CRLF & "      @VlrSoma = 0 "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "   DECLARE CurHIMVCORP CURSOR"
                vSQL = vSQL & CRLF & "     FOR SELECT CODIGO from HIMVCORP WHERE COD_PAG = @CodDemOrig AND SALAO = @CodSalOrig"
                vSQL = vSQL & CRLF & "     OPEN CurHIMVCORP"
                vSQL = vSQL & CRLF & "     FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & "     WHILE (@@FETCH_STATUS <> -1)"
                vSQL = vSQL & CRLF & "        BEGIN"
                vSQL = vSQL & CRLF & "        SELECT "
                vSQL = vSQL & CRLF & "           @VlrParcela = ROUND((@VlrTotCardDeb * VLTOTAL / @VlrTotPago), 2)"
                vSQL = vSQL & CRLF & "        FROM "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        WHERE "
                vSQL = vSQL & CRLF & "           SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "           CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "        UPDATE "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        SET "
                vSQL = vSQL & CRLF & "           VlrPagCardDeb = @VlrParcela"
                vSQL = vSQL & CRLF & "        FROM "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        WHERE "
                vSQL = vSQL & CRLF & "           SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "           CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & "     "
                vSQL = vSQL & CRLF & "        SELECT @VlrSoma = @VlrSoma + @VlrParcela"
                vSQL = vSQL & CRLF & " "
                vSQL = vSQL & CRLF & "        FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & "     END"
                vSQL = vSQL & CRLF & "     UPDATE "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     SET "
                vSQL = vSQL & CRLF & "        VlrPagCardDeb = @VlrTotCardDeb - @VlrSoma"
                vSQL = vSQL & CRLF & "     FROM "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     WHERE "
                vSQL = vSQL & CRLF & "        SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "        CODIGO = @CodDemOrig "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "   DEALLOCATE CurHIMVCORP"
                vSQL = vSQL & CRLF & "   END "
                vSQL = vSQL & CRLF & "ELSE "
                vSQL = vSQL & CRLF & "   UPDATE "
                vSQL = vSQL & CRLF & "      HIMVCORP "
                vSQL = vSQL & CRLF & "   SET "
                vSQL = vSQL & CRLF & "      VlrPagCardDeb = 0"
                vSQL = vSQL & CRLF & "   WHERE "
                vSQL = vSQL & CRLF & "      COD_PAG = @CodDemOrig AND "
                vSQL = vSQL & CRLF & "      SALAO   = @CodSalOrig   "
                vSQL = vSQL & CRLF & "      "
                vSQL = vSQL & CRLF & "/********************************************************"
                vSQL = vSQL & CRLF & "  RATEIA PAGAMENTO EM DEPOSITO"
                vSQL = vSQL & CRLF & "********************************************************/"
                ' Deposits are split last; because of the 0 default the IF is true unless a caller
                ' passes NULL explicitly.
                vSQL = vSQL & CRLF & "IF @VlrTotDeposito IS NOT NULL"
                vSQL = vSQL & CRLF & "   BEGIN "
                vSQL = vSQL & CRLF & "   SELECT"
                vSQL = vSQL & CRLF & "      @VlrSoma = 0 "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "   DECLARE CurHIMVCORP CURSOR"
                vSQL = vSQL & CRLF & "     FOR SELECT CODIGO from HIMVCORP WHERE COD_PAG = @CodDemOrig AND SALAO = @CodSalOrig"
                vSQL = vSQL & CRLF & "     OPEN CurHIMVCORP"
                vSQL = vSQL & CRLF & "     FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & "     WHILE (@@FETCH_STATUS <> -1)"
                vSQL = vSQL & CRLF & "        BEGIN"
                vSQL = vSQL & CRLF & "        SELECT "
                vSQL = vSQL & CRLF & "           @VlrParcela = ROUND((@VlrTotDeposito * VLTOTAL / @VlrTotPago), 2)"
                vSQL = vSQL & CRLF & "        FROM "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        WHERE "
                vSQL = vSQL & CRLF & "           SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "           CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "        UPDATE "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        SET "
                vSQL = vSQL & CRLF & "           VlrPagDeposito = @VlrParcela"
                vSQL = vSQL & CRLF & "        FROM "
                vSQL = vSQL & CRLF & "           HIMVCORP "
                vSQL = vSQL & CRLF & "        WHERE "
                vSQL = vSQL & CRLF & "           SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "           CODIGO = @CODIGO "
                vSQL = vSQL & CRLF & "     "
                vSQL = vSQL & CRLF & "        SELECT @VlrSoma = @VlrSoma + @VlrParcela"
                vSQL = vSQL & CRLF & " "
                vSQL = vSQL & CRLF & "        FETCH NEXT FROM CurHIMVCORP INTO @CODIGO"
                vSQL = vSQL & CRLF & "     END"
                vSQL = vSQL & CRLF & "     UPDATE "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     SET "
                vSQL = vSQL & CRLF & "        VlrPagDeposito = @VlrTotDeposito - @VlrSoma"
                vSQL = vSQL & CRLF & "     FROM "
                vSQL = vSQL & CRLF & "        HIMVCORP "
                vSQL = vSQL & CRLF & "     WHERE "
                vSQL = vSQL & CRLF & "        SALAO  = @CodSalOrig AND "
                vSQL = vSQL & CRLF & "        CODIGO = @CodDemOrig "
                vSQL = vSQL & CRLF & ""
                vSQL = vSQL & CRLF & "   DEALLOCATE CurHIMVCORP"
                vSQL = vSQL & CRLF & "   END "
                vSQL = vSQL & CRLF & "ELSE "
                vSQL = vSQL & CRLF & "   UPDATE "
                vSQL = vSQL & CRLF & "      HIMVCORP "
                vSQL = vSQL & CRLF & "   SET "
                vSQL = vSQL & CRLF & "      VlrPagDeposito = 0"
                vSQL = vSQL & CRLF & "   WHERE "
                vSQL = vSQL & CRLF & "      COD_PAG = @CodDemOrig AND "
                vSQL = vSQL & CRLF & "      SALAO   = @CodSalOrig   "

                vSQL = vSQL & CRLF & ""
                ' FIM is the jump target of the zero-total test near the top, letting that case
                ' skip every update.
                vSQL = vSQL & CRLF & "FIM:"
                gSubExecutaSQL(TmpDB, vSQL)

                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100204"

        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                ' The primary key has to go before HorIni can change type, and is then rebuilt on
                ' Salao, CodProf, WeekDay and HorIni; a duplicate on those four columns in
                ' existing data would make the rebuild fail.
                vSQL = "ALTER TABLE AgeHoras DROP CONSTRAINT [PK_AgeHoras]"
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = "ALTER TABLE AgeHoras ALTER COLUMN HorIni int not null "
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = "ALTER TABLE [dbo].[AgeHoras] ADD  CONSTRAINT [PK_AgeHoras] PRIMARY KEY CLUSTERED ([Salao] ASC,[CodProf] ASC,[WeekDay] ASC, [HorIni] ASC ) "
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100205"

        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                ' Both indexes and the key are dropped because each one uses NumTel, which cannot
                ' be altered while any of them exists; only the key and NDX_NUMTEL are recreated.
                vSQL = "ALTER TABLE AgeTel DROP CONSTRAINT PK_AgeTel"
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = "DROP INDEX AgeTel.NDX_NUMTEL"
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = "DROP INDEX AgeTel.NDX_NUMTEL2"
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = "ALTER TABLE AgeTel ALTER COLUMN NumTel char(10) not null"
                gSubExecutaSQL(TmpDB, vSQL)

                ' The recreated key is nonclustered and spans NumDDD, NumTel and CodCli, so one
                ' phone number may belong to several clients.
                vSQL = "ALTER TABLE AgeTel ADD CONSTRAINT PK_AgeTel PRIMARY KEY NONCLUSTERED (" & vbTab & "NumDDD ASC," & vbTab & "NumTel ASC," & vbTab & "CodCli ASC)"
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = "CREATE INDEX NDX_NUMTEL ON AgeTel (NumDDD," & vbTab & "NumTel)"
                gSubExecutaSQL(TmpDB, vSQL)

                ' AgeCliente.NumTel is given the same char(10) width as AgeTel.NumTel.
                vSQL = "ALTER TABLE AgeCliente ALTER COLUMN NumTel char(10) null "
                gSubExecutaSQL(TmpDB, vSQL)

                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100206"
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                ' Duracao is added as a nullable integer, so existing agenda rows keep NULL.
                vSQL = "ALTER TABLE AgeCliente ADD Duracao INT NULL "
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100207"
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                ' Adding an IDENTITY column to a filled table makes the server number the existing
                ' rows at once, so the column can be NOT NULL without a default.
                vSQL = "ALTER TABLE AgeFolga ADD SeqReg INT IDENTITY(1,1) NOT NULL "
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100208"
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                ' SALAO on HISALAO becomes a nullable varchar(20).
                vSQL = "ALTER TABLE HISALAO ALTER COLUMN SALAO varchar(20) NULL "
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100209"
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                ' Entry 2005 is placed at hierarchy code '002001' by step 100217.
                vSQL = "INSERT INTO SegAtivCab (SeqReg, NomAtv, CodAtv) " & _
                       "VALUES (2005, '   Parametros Salão', 'TABSAL') "
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100210"
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then

                vSQL = ""
                ' TabCartEleUpd keeps SysOpCartao in step with the debit-card table: each inserted
                ' or updated card gets an operator row numbered CodCart + 100, so card 3 becomes
                ' operator 103, the same offset HIMVCORPUpd applies to CodOpeChqEle.
                vSQL = vSQL & "CREATE TRIGGER TabCartEleUpd ON TabCartEle " & CRLF
                vSQL = vSQL & "FOR INSERT,UPDATE " & CRLF
                vSQL = vSQL & "AS " & CRLF
                ' IDENTITY_INSERT lets the INSERT supply its own SeqReg for the identity column;
                ' it is switched off again right after, since only one table per session may have
                ' it on.
                vSQL = vSQL & "   SET IDENTITY_INSERT SysOpCartao ON " & CRLF
                vSQL = vSQL & "   INSERT INTO SysOpCartao" & CRLF
                vSQL = vSQL & "      (SeqReg, CodCart, DesCart, CodMoe, TxAdm, TipCobTx, TipPrest)" & CRLF
                vSQL = vSQL & "   SELECT" & CRLF
                vSQL = vSQL & "      CodCart + 100," & CRLF
                vSQL = vSQL & "      CodCart + 100," & CRLF
                vSQL = vSQL & "      DesCart," & CRLF
                vSQL = vSQL & "      'R'," & CRLF
                vSQL = vSQL & "      TaxaAdm," & CRLF
                vSQL = vSQL & "      1," & CRLF
                vSQL = vSQL & "      1" & CRLF
                vSQL = vSQL & "   From" & CRLF
                vSQL = vSQL & "     Inserted" & CRLF
                vSQL = vSQL & "   Where" & CRLF
                ' The NOT EXISTS filter inserts only cards that have no operator row yet, so an
                ' UPDATE on an existing card adds nothing.
                vSQL = vSQL & "      NOT EXISTS (SELECT * FROM SysOpCartao A WHERE A.SeqReg = Inserted.CodCart + 100)" & _
                              CRLF
                vSQL = vSQL & "   SET IDENTITY_INSERT SysOpCartao OFF" & CRLF
                ' The UPDATE then copies the name and fee onto the operator row, covering both
                ' rows just inserted and rows that already existed.
                vSQL = vSQL & "   Update" & CRLF
                vSQL = vSQL & "      SysOpCartao" & CRLF
                vSQL = vSQL & "   SET" & CRLF
                vSQL = vSQL & "      TxAdm   = Inserted.TaxaAdm ," & CRLF
                vSQL = vSQL & "      DesCart = Inserted.DesCart" & CRLF
                vSQL = vSQL & "   From" & CRLF
                vSQL = vSQL & "      Inserted" & CRLF
                vSQL = vSQL & "   Where" & CRLF
                vSQL = vSQL & "      SysOpCartao.SeqReg = Inserted.CodCart + 100" & CRLF
                gSubExecutaSQL(TmpDB, vSQL)

                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100217"
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                vSQL = ""
                ' The new column is added in its own batch because the server compiles a whole
                ' batch before running it and would reject the UPDATEs below if CodHie did not
                ' exist yet.
                vSQL = vSQL & "ALTER TABLE SegAtivCab ADD CodHie varchar(12) null"
                gSubExecutaSQL(TmpDB, vSQL)
                vSQL = ""
                ' CodHie encodes the menu tree in three-digit levels: '002' is a top entry,
                ' '002002' a child of it and '002002001' a child of that, so sorting on CodHie
                ' lists each entry under its parent.
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '001' WHERE SeqReg = 1000" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '001001' WHERE SeqReg = 1001" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '001002' WHERE SeqReg = 1002" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '001003' WHERE SeqReg = 1003" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '001004' WHERE SeqReg = 1004" & CRLF
                ' SeqReg 1006, inserted in step 100188, becomes the fifth child of '001'.
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '001005' WHERE SeqReg = 1006" & CRLF

                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002001' WHERE SeqReg = 2005" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002002' WHERE SeqReg = 2000" & CRLF
                ' The rows inserted in step 100196 are renamed here and placed under '002002',
                ' turning the earlier flat names into submenu items.
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002002001', NomAtv = 'Cargos & Funções' WHERE SeqReg = 2015" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002002002', NomAtv = 'Estacionamento'  WHERE SeqReg = 2070" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002002003', NomAtv = 'Classe de Cliente' WHERE SeqReg = 2060" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002002004', NomAtv = 'Conta Corrente'  WHERE SeqReg = 2095" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002002005', NomAtv = 'Cartão de Crédito'  WHERE SeqReg = 2080" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002002006', NomAtv = 'Cartão de Débito' WHERE SeqReg = 2090" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002002007', NomAtv = 'Família de Produtos' WHERE SeqReg = 2045" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002002008', NomAtv = 'Grupos de Serviços'  WHERE SeqReg = 2040" & CRLF

                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002003' WHERE SeqReg = 2020" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002003001' WHERE SeqReg = 2021" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002003002' WHERE SeqReg = 2022" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002004' WHERE SeqReg = 2050" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002005' WHERE SeqReg = 2030" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002005001' WHERE SeqReg = 2033" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002005002' WHERE SeqReg = 2035" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002005003' WHERE SeqReg = 2037" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '002005004' WHERE SeqReg = 2039" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '003001' WHERE SeqReg = 2010" & CRLF

                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '010' WHERE SeqReg = 4000" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '010001' WHERE SeqReg = 4010" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '010001001' WHERE SeqReg = 4011" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '010001002' WHERE SeqReg = 4012" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '010002' WHERE SeqReg = 4020" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '010002001' WHERE SeqReg = 4021" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '010002002' WHERE SeqReg = 4022" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '010002003' WHERE SeqReg = 4023" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '010003' WHERE SeqReg = 4030" & CRLF

                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '005' WHERE SeqReg = 5000" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '005001' WHERE SeqReg = 5001" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '005002' WHERE SeqReg = 5002" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '005003' WHERE SeqReg = 5003" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '005004' WHERE SeqReg = 5004" & CRLF

                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015' WHERE SeqReg = 7000" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015001' WHERE SeqReg = 7001" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015002' WHERE SeqReg = 7002" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015003' WHERE SeqReg = 7003" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015004' WHERE SeqReg = 7004" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015005' WHERE SeqReg = 7005" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015006' WHERE SeqReg = 7006" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015007' WHERE SeqReg = 7007" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015008' WHERE SeqReg = 7008" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015009' WHERE SeqReg = 7009" & CRLF

                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015010' WHERE SeqReg = 7011" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015011' WHERE SeqReg = 7012" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015012' WHERE SeqReg = 7013" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015013' WHERE SeqReg = 7014" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015014' WHERE SeqReg = 7015" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015015' WHERE SeqReg = 7050" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015016' WHERE SeqReg = 7070" & CRLF
                vSQL = vSQL & "UPDATE SegAtivCab SET CodHie = '015017' WHERE SeqReg = 7080" & CRLF
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                ' Entries 1999 and 2009 are the parents '002' and '003' that the codes above point
                ' to, and 2011 becomes the second child of '003' next to 2010 at '003001'.
                vSQL = vSQL & "INSERT INTO SegAtivCab (Seqreg, NomAtv, CodAtv, CodHie) VALUES (1999, 'Configuração', 'CONFIG', '002')" & CRLF
                vSQL = vSQL & "INSERT INTO SegAtivCab (Seqreg, NomAtv, CodAtv, CodHie) VALUES (2009, 'Cadastro', 'CAD', '003')" & CRLF
                vSQL = vSQL & "INSERT INTO SegAtivCab (Seqreg, NomAtv, CodAtv, CodHie) VALUES (2011, 'Cadastro de Fornecedor', 'TABFOR', '003002')" & CRLF
                gSubExecutaSQL(TmpDB, vSQL)

                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100218"
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                ' The old trigger is dropped so the CREATE below does not fail on an existing
                ' name.
                vSQL = "DROP TRIGGER SysOpCartao_Del "
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                vSQL = vSQL & "CREATE TRIGGER SysOpCartao_Del ON SysOpCartao" & CRLF
                vSQL = vSQL & "FOR DELETE  " & CRLF
                vSQL = vSQL & "AS " & CRLF
                ' At the start of a trigger @@ROWCOUNT holds the number of rows the firing DELETE
                ' removed, so any delete of more than one row is rolled back with an error.
                vSQL = vSQL & "IF @@ROWCOUNT > 1 " & CRLF
                vSQL = vSQL & "    BEGIN " & CRLF
                vSQL = vSQL & "    ROLLBACK TRANSACTION" & CRLF
                vSQL = vSQL & "    RAISERROR('Nao e permitido multipla exclusao',16,1)" & CRLF
                vSQL = vSQL & "    END" & CRLF
                vSQL = vSQL & "ELSE" & CRLF
                vSQL = vSQL & "    BEGIN     " & CRLF
                ' A single-row delete is also rolled back when FinOprRecCV still refers to the
                ' card through CodCart, so a card with movements cannot be removed.
                vSQL = vSQL & "    IF EXISTS(" & CRLF
                vSQL = vSQL & "         SELECT " & CRLF
                vSQL = vSQL & "            * " & CRLF
                vSQL = vSQL & "         FROM " & CRLF
                vSQL = vSQL & "            Deleted D," & CRLF
                vSQL = vSQL & "            FinOprRecCV A" & CRLF
                vSQL = vSQL & "         WHERE " & CRLF
                vSQL = vSQL & "            A.CodCart    = D.SeqReg " & CRLF
                vSQL = vSQL & "              )" & CRLF
                vSQL = vSQL & "       BEGIN " & CRLF
                vSQL = vSQL & "       ROLLBACK TRANSACTION" & CRLF
                vSQL = vSQL & "       RAISERROR('Nao e permitido a exclusao pois há movimento para este cartão',16,1)" & _
                              CRLF
                vSQL = vSQL & "       END" & CRLF
                vSQL = vSQL & "    END " & CRLF
                gSubExecutaSQL(TmpDB, vSQL)

                ' StFamilia gets the same two rules: no multi-row delete, and no delete while
                ' StCadPro has products with that family code.
                vSQL = "DROP TRIGGER StFamilia_Del "
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                vSQL = vSQL & "CREATE TRIGGER StFamilia_Del ON StFamilia" & CRLF
                vSQL = vSQL & "FOR DELETE  " & CRLF
                vSQL = vSQL & "AS " & CRLF
                vSQL = vSQL & "IF @@ROWCOUNT > 1 " & CRLF
                vSQL = vSQL & "    BEGIN " & CRLF
                vSQL = vSQL & "    ROLLBACK TRANSACTION" & CRLF
                vSQL = vSQL & "    RAISERROR('Nao e permitido multipla exclusao',16,1)" & CRLF
                vSQL = vSQL & "END" & CRLF
                vSQL = vSQL & "ELSE" & CRLF
                vSQL = vSQL & "    BEGIN     " & CRLF
                vSQL = vSQL & "    IF EXISTS(" & CRLF
                vSQL = vSQL & "         SELECT " & CRLF
                vSQL = vSQL & "            * " & CRLF
                vSQL = vSQL & "         FROM " & CRLF
                vSQL = vSQL & "            Deleted D," & CRLF
                vSQL = vSQL & "            StCadPro A" & CRLF & CRLF
                vSQL = vSQL & "         WHERE " & CRLF
                vSQL = vSQL & "            A.CodFam    = D.Codfam " & CRLF
                vSQL = vSQL & "              )" & CRLF
                vSQL = vSQL & "       BEGIN " & CRLF
                vSQL = vSQL & "       ROLLBACK TRANSACTION" & CRLF
                vSQL = vSQL & "       RAISERROR('Nao e permitido a exclusao pois há produtos relacionados a esta familia',16,1)" & _
                              CRLF
                vSQL = vSQL & "       END" & CRLF & CRLF
                vSQL = vSQL & "    END " & CRLF
                gSubExecutaSQL(TmpDB, vSQL)

                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100220"

        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                vSQL = ""
                ' The edit date and the editing user are added together in one batch.
                vSQL = vSQL & gFunSQLCriaCampo("StMovItemSol", "DtaEdt", "datetime")
                vSQL = vSQL & gFunSQLCriaCampo("StMovItemSol", "UserIDEdt", "varchar(20) NULL")
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100225"
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                ' The function is dropped first so it can be recreated with the new body.
                vSQL = "DROP FUNCTION gFunGetNomeAssist "
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                ' gFunGetNomeAssist returns the assistant name, or list of names, for one service
                ' of a document: a single assistant's ABREV, or, when the item's CodAju is '999',
                ' every assistant recorded for it in HIMVCOMISS, each with only its first letter
                ' in upper case.
                vSQL = vSQL & "CREATE FUNCTION [dbo].[gFunGetNomeAssist](" & CRLF
                vSQL = vSQL & "   @CodSalao char(3), " & CRLF
                vSQL = vSQL & "   @CodElradex char(10), " & CRLF
                vSQL = vSQL & "   @CodServ char(10))" & CRLF
                vSQL = vSQL & "RETURNS varchar(255) AS "
                vSQL = vSQL & "BEGIN" & CRLF
                vSQL = vSQL & "   DECLARE " & CRLF
                vSQL = vSQL & "       @NomeTmp varchar(255),"
                vSQL = vSQL & "       @Nome varchar(255)," & CRLF
                vSQL = vSQL & "       @CodAss char(5)"
                vSQL = vSQL & "" & CRLF
                ' If several HIMVITEM rows match, the variables keep the values of the last one
                ' read. When none match, @Nome stays NULL and the function returns NULL.
                vSQL = vSQL & "SELECT " & CRLF
                vSQL = vSQL & "   @CodAss = CodAju," & CRLF
                vSQL = vSQL & "   @Nome = ''" & CRLF
                vSQL = vSQL & "FROM " & CRLF
                vSQL = vSQL & "   HIMVITEM " & CRLF
                vSQL = vSQL & "WHERE " & CRLF
                vSQL = vSQL & "   SALAO = @CodSalao AND " & CRLF
                vSQL = vSQL & "   CODIGO = @CodElradex AND " & CRLF
                vSQL = vSQL & "   SERV  = @CodServ" & CRLF
                vSQL = vSQL & "" & CRLF
                ' '999' marks an item with several assistants, whose codes are then read from
                ' HIMVCOMISS for the same salon, document and service.
                vSQL = vSQL & "IF @CodAss = '999' " & CRLF
                vSQL = vSQL & "   BEGIN" & CRLF
                vSQL = vSQL & "   DECLARE CUR_TMP_ASSIS CURSOR " & CRLF
                vSQL = vSQL & "   FOR SELECT B.ABREV FROM HIMVCOMISS A LEFT JOIN HICDFUNC B ON B.CODIGO = A.CODAJU WHERE A.SALAO = @CodSalao AND A.CODIGO = @CodElradex AND A.SERV = @CodServ" & _
                              CRLF
                vSQL = vSQL & "   OPEN CUR_TMP_ASSIS" & CRLF
                vSQL = vSQL & "   FETCH NEXT FROM CUR_TMP_ASSIS INTO @NomeTmp" & CRLF
                vSQL = vSQL & "   WHILE (@@FETCH_STATUS <> -1) " & CRLF
                vSQL = vSQL & "      BEGIN    " & CRLF
                ' Each name keeps its first letter upper case and the rest lower case, with
                ' trailing spaces removed: "MARIA " becomes "Maria".
                vSQL = vSQL & "      SELECT @NomeTmp = rtrim(upper(substring(@NomeTmp,1,1)) + lower(substring(@NomeTmp,2,255)))" & _
                              CRLF
                vSQL = vSQL & "      SELECT @Nome = @Nome + @NomeTmp + ',' " & CRLF
                vSQL = vSQL & "      FETCH NEXT FROM CUR_TMP_ASSIS INTO @NomeTmp" & CRLF
                vSQL = vSQL & "      END" & CRLF
                ' Every name was followed by a comma, so the last character is cut: "Maria,Ana,"
                ' becomes "Maria,Ana".
                vSQL = vSQL & "   IF @Nome <> ''" & CRLF
                vSQL = vSQL & "      SELECT @Nome = SUBSTRING(@Nome,1,LEN(@Nome)-1)" & CRLF
                vSQL = vSQL & "   END " & CRLF
                vSQL = vSQL & "ELSE    " & CRLF
                vSQL = vSQL & "   BEGIN" & CRLF
                ' A single assistant code is looked up directly in HICDFUNC and capitalised the
                ' same way.
                vSQL = vSQL & "   SELECT @Nome = ABREV FROM HICDFUNC WHERE CODIGO = @CodAss" & CRLF
                vSQL = vSQL & "   SELECT @Nome = rtrim(upper(substring(@Nome,1,1)) + lower(substring(@Nome,2,255)))" & CRLF
                vSQL = vSQL & "   END " & CRLF
                vSQL = vSQL & "   RETURN(@Nome)" & CRLF
                vSQL = vSQL & "END " & CRLF
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100226"

        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                vSQL = ""
                ' SesControle records one row per session, numbered by the identity SeqReg, with
                ' the user, browser details, address and entry and exit times.
                vSQL = vSQL & "CREATE TABLE SesControle "
                vSQL = vSQL & "( "
                vSQL = vSQL & "    SeqReg      int IDENTITY(1,1) NOT NULL, "
                vSQL = vSQL & "    SessionID   varchar(40) NULL, "
                vSQL = vSQL & "    UserID      varchar(40) NULL, "
                vSQL = vSQL & "    Browser     varchar(40) NULL, "
                vSQL = vSQL & "    Version     varchar(40) NULL, "
                vSQL = vSQL & "    Plataform   varchar(40) NULL, "
                vSQL = vSQL & "    Address     varchar(40) NULL, "
                vSQL = vSQL & "    DtaEnt      datetime NULL, "
                vSQL = vSQL & "    DtaSai      datetime NULL "
                vSQL = vSQL & "    CONSTRAINT SesControle_PK PRIMARY KEY CLUSTERED "
                vSQL = vSQL & "    ( "
                vSQL = vSQL & "     SeqReg ASC "
                vSQL = vSQL & "    )    "
                vSQL = vSQL & ")    "
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100227"
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                vSQL = ""
                ' HabWeb is added in its own batch so the UPDATE that follows can compile against
                ' it.
                vSQL = vSQL & gFunSQLCriaCampo("HICDFUNC", "HabWeb", "smallint")
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                ' Every existing employee is set to 1, so all of them start with the flag on.
                vSQL = vSQL & "UPDATE HICDFUNC SET HabWeb = 1 "
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

        vSQL = ""
        vVersao = "100228"
        If gFunPegaParametro("gVersaoDBSalao", "000000") < vVersao Then
            If gSubAbreDatabase(NomeDB, Password, TmpDB) = True Then
                ' The procedure is dropped first so the CREATE below does not fail on an existing
                ' name.
                vSQL = "DROP PROCEDURE CriaComissao "
                gSubExecutaSQL(TmpDB, vSQL)

                vSQL = ""
                ' CriaComissao computes commission figures for a date range and leaves them in
                ' four global temporary tables: client counts, service totals, period payments by
                ' kind, and payments received in the period. Global tables outlive the procedure
                ' call, so the caller can read them after it returns. Salon '99' and employee
                ' '000' act as "all" in every filter.
                vSQL = vSQL & "CREATE  PROCEDURE CriaComissao " & CRLF
                vSQL = vSQL & "   @DtaIni   smalldatetime,     " & CRLF
                vSQL = vSQL & "   @DtaFim   smalldatetime,     " & CRLF
                vSQL = vSQL & "   @Salao    char(2),     " & CRLF
                vSQL = vSQL & "   @CodFunc  char(3)    " & CRLF
                vSQL = vSQL & "AS " & CRLF
                ' SELECT INTO fails when its target exists, so any table left by an earlier call
                ' is dropped first; global temporary tables keep their exact name in tempdb, which
                ' is what the existence test searches.
                vSQL = vSQL & "IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '##ApuraTotalServ' )" & CRLF
                vSQL = vSQL & "   DROP TABLE ##ApuraTotalServ " & CRLF
                vSQL = vSQL & "IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '##ApuraTotalPrazoServ' )" & _
                              CRLF
                vSQL = vSQL & "   DROP TABLE ##ApuraTotalPrazoServ " & CRLF
                vSQL = vSQL & "IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '##ApuraTotalPrazoServAnt' )" & _
                              CRLF
                vSQL = vSQL & "   DROP TABLE ##ApuraTotalPrazoServAnt" & CRLF
                vSQL = vSQL & "IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '##ApuraQtde' )" & CRLF
                vSQL = vSQL & "   DROP TABLE ##ApuraQtde" & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "/************************************************" & CRLF
                vSQL = vSQL & "   APURAÇÃO DA QTDE DE CLIENTES" & CRLF
                vSQL = vSQL & "************************************************/" & CRLF
                ' ##ApuraQtde counts, for each employee, the documents in the period that have at
                ' least one item or commission row for that employee; a document with both still
                ' counts once.
                vSQL = vSQL & "SELECT  " & CRLF
                vSQL = vSQL & "   HICDFUNC.SALAO, " & CRLF
                vSQL = vSQL & "   HICDFUNC.CODIGO AS CODFUNC, " & CRLF
                vSQL = vSQL & "   ( " & CRLF
                vSQL = vSQL & "      SELECT  " & CRLF
                vSQL = vSQL & "         COUNT(*) " & CRLF
                vSQL = vSQL & "      FROM  " & CRLF
                vSQL = vSQL & "         HIMVCORP " & CRLF
                vSQL = vSQL & "      WHERE    " & CRLF
                vSQL = vSQL & "         EXISTS (  " & CRLF
                vSQL = vSQL & "             SELECT  " & CRLF
                vSQL = vSQL & "                *  " & CRLF
                vSQL = vSQL & "             FROM  " & CRLF
                vSQL = vSQL & "                HIMVITEM A  " & CRLF
                vSQL = vSQL & "             WHERE  " & CRLF
                vSQL = vSQL & "                A.DATA >= @DtaIni AND  " & CRLF
                vSQL = vSQL & "                A.DATA <= @DtaFim AND  " & CRLF
                vSQL = vSQL & "                A.SALAO   = HICDFUNC.SALAO AND  " & CRLF
                vSQL = vSQL & "                A.CODFUNC = HICDFUNC.CODIGO AND  " & CRLF
                vSQL = vSQL & "                A.SALAO = HIMVCORP.SALAO AND  " & CRLF
                vSQL = vSQL & "                A.CODIGO = HIMVCORP.CODIGO  " & CRLF
                vSQL = vSQL & "         ) OR "
                vSQL = vSQL & "         EXISTS (  " & CRLF
                vSQL = vSQL & "             SELECT  " & CRLF
                vSQL = vSQL & "                *  " & CRLF
                vSQL = vSQL & "             FROM  " & CRLF
                vSQL = vSQL & "                HIMVCOMISS A  " & CRLF
                vSQL = vSQL & "             WHERE  " & CRLF
                vSQL = vSQL & "                A.DATA >= @DtaIni AND  " & CRLF
                vSQL = vSQL & "                A.DATA <= @DtaFim AND  " & CRLF
                vSQL = vSQL & "                A.SALAO   = HICDFUNC.SALAO AND  " & CRLF
                vSQL = vSQL & "                A.CODFUNC = HICDFUNC.CODIGO AND  " & CRLF
                vSQL = vSQL & "                A.SALAO = HIMVCORP.SALAO AND  " & CRLF
                vSQL = vSQL & "                A.CODIGO = HIMVCORP.CODIGO  " & CRLF
                vSQL = vSQL & "         ) " & CRLF
                vSQL = vSQL & "   ) AS QtdCli " & CRLF
                vSQL = vSQL & "INTO  " & CRLF
                vSQL = vSQL & "   ##ApuraQtde " & CRLF
                vSQL = vSQL & "FROM  " & CRLF
                vSQL = vSQL & "   HICDFUNC " & CRLF
                vSQL = vSQL & "WHERE  " & CRLF
                ' Passing '99' as the salon disables the salon filter, so every employee of every
                ' salon gets a row.
                vSQL = vSQL & "   HICDFUNC.SALAO = @Salao OR  " & CRLF
                vSQL = vSQL & "   @SALAO = '99'     " & CRLF
                vSQL = vSQL & "/************************************************" & CRLF
                vSQL = vSQL & "   APURAÇÃO DA COMISSÃO TOTAL " & CRLF
                vSQL = vSQL & "************************************************/" & CRLF
                ' ##ApuraTotalServ has one row per employee, salon, document and service. The
                ' employee is the one on the commission row when there is one and otherwise the
                ' one on the item, so commission rows reassign the service.
                vSQL = vSQL & "SELECT     " & CRLF
                vSQL = vSQL & "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) AS CODFUNC,    " & CRLF
                vSQL = vSQL & "   HIMVITEM.SALAO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.CODIGO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.SERV ,    " & CRLF
                vSQL = vSQL & "   1 AS QtdServ, " & CRLF
                vSQL = vSQL & "   SUM(COALESCE(HIMVITEM.VlrDesEstac, 0 )) AS VlrDesEstac," & CRLF
                ' The rate is the employee's rate for the service group (the first two characters
                ' of SERV) from HIFUNSER, else the employee's general rate, else 0.
                vSQL = vSQL & "   MAX(COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 )) AS PerCom," & CRLF
                ' The base is the item total minus parking: the item's own VlrDesEstac when
                ' present, nothing when the total is 0, else the service's VlrEstac; it is then
                ' scaled by PerServ, 1 when absent. A total of 100 with parking 10 and PerServ 0.5
                ' gives 45.
                vSQL = vSQL & "   SUM((COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVCOMISS.PerServ, 1)) AS VlrTot ,    " & _
                              CRLF
                ' The commission applies the rate to that scaled base and rounds to two places: 45
                ' at 40 per cent gives 18.00.
                vSQL = vSQL & "   SUM(ROUND((COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVCOMISS.PerServ, 1) * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 , 2)) AS VlrTotCom " & CRLF
                vSQL = vSQL & "INTO     " & CRLF
                vSQL = vSQL & "   ##ApuraTotalServ " & CRLF
                vSQL = vSQL & "FROM     " & CRLF
                vSQL = vSQL & "   HIMVITEM     " & CRLF
                vSQL = vSQL & "   LEFT JOIN HIMVCOMISS        " & CRLF
                vSQL = vSQL & "      ON HIMVCOMISS.SALAO  = HIMVITEM.SALAO  AND            " & CRLF
                vSQL = vSQL & "         HIMVCOMISS.CODIGO = HIMVITEM.CODIGO AND           " & CRLF
                vSQL = vSQL & "         HIMVCOMISS.SERV   = HIMVITEM.SERV      " & CRLF
                vSQL = vSQL & "   LEFT JOIN HIMVCORP       " & CRLF
                vSQL = vSQL & "      ON HIMVCORP.SALAO  = HIMVITEM.SALAO AND           " & CRLF
                vSQL = vSQL & "         HIMVCORP.CODIGO = HIMVITEM.CODIGO    " & CRLF
                vSQL = vSQL & "   LEFT JOIN HICDFUNC       " & CRLF
                vSQL = vSQL & "      ON HICDFUNC.SALAO = HIMVITEM.SALAO AND           " & CRLF
                vSQL = vSQL & "         HICDFUNC.CODIGO = COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC)  " & CRLF
                vSQL = vSQL & "   LEFT JOIN HIFUNSER       " & CRLF
                vSQL = vSQL & "      ON HIFUNSER.SALAO = HIMVITEM.SALAO AND           " & CRLF
                vSQL = vSQL & "         HIFUNSER.CODIGO = COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) AND           " & CRLF
                vSQL = vSQL & "         HIFUNSER.CodPrd = substring(HIMVITEM.SERV,1,2)    " & CRLF
                vSQL = vSQL & "   LEFT JOIN HICADSRV       " & CRLF
                vSQL = vSQL & "      ON HICADSRV.CODIGO = HIMVITEM.SERV  " & CRLF
                vSQL = vSQL & "WHERE     " & CRLF
                ' Items of employee '000' are excluded, and an @CodFunc of '000' selects all other
                ' employees; both date bounds are inclusive.
                vSQL = vSQL & "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) <> '000' AND " & CRLF
                vSQL = vSQL & "   (       " & CRLF
                vSQL = vSQL & "      HIMVITEM.SALAO = @SALAO OR        " & CRLF
                vSQL = vSQL & "      @SALAO = '99'     " & CRLF
                vSQL = vSQL & "   ) AND     " & CRLF
                vSQL = vSQL & "   (        " & CRLF
                vSQL = vSQL & "      COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) = @CodFunc OR        " & CRLF
                vSQL = vSQL & "      @CodFunc = '000'     " & CRLF
                vSQL = vSQL & "   ) AND     " & CRLF
                vSQL = vSQL & "      HIMVITEM.DATA >= @DtaIni AND     " & CRLF
                vSQL = vSQL & "      HIMVITEM.DATA <= @DtaFim  " & CRLF
                vSQL = vSQL & "GROUP BY      " & CRLF
                vSQL = vSQL & "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC),    " & CRLF
                vSQL = vSQL & "   HIMVITEM.SALAO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.CODIGO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.SERV  " & CRLF
                vSQL = vSQL & "ORDER BY      " & CRLF
                vSQL = vSQL & "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC),    " & CRLF
                vSQL = vSQL & "   HIMVITEM.SALAO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.CODIGO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.SERV  " & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "/************************************************" & CRLF
                vSQL = vSQL & "   INCLUSÃO DE SERVIÇOS NÃO CADASTRADOS" & CRLF
                vSQL = vSQL & "************************************************/" & CRLF
                ' Every service code found in the totals but missing from HICADSRV is added with
                ' its first two characters as group and '-x-' as both names.
                vSQL = vSQL & "INSERT INTO HICADSRV     " & CRLF
                vSQL = vSQL & "   (CodGrp, RESUMIDO, CODIGO, ESPECIFICA) " & CRLF
                vSQL = vSQL & "SELECT DISTINCT     " & CRLF
                vSQL = vSQL & "   SUBSTRING(SERV ,1,2), " & CRLF
                vSQL = vSQL & "   '-x-', " & CRLF
                vSQL = vSQL & "   SERV, " & CRLF
                vSQL = vSQL & "   '-x-' " & CRLF
                vSQL = vSQL & "FROM     " & CRLF
                vSQL = vSQL & "   ##ApuraTotalServ  " & CRLF
                vSQL = vSQL & "WHERE    " & CRLF
                vSQL = vSQL & "   NOT EXISTS (SELECT * FROM HICADSRV WHERE HICADSRV.CODIGO = ##ApuraTotalServ.SERV) AND     " & _
                              CRLF
                vSQL = vSQL & "   SERV IS NOT NULL   " & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "/************************************************" & CRLF
                vSQL = vSQL & "   CALCULO DE VALOR ATUAL  " & CRLF
                vSQL = vSQL & "************************************************/" & CRLF
                ' ##ApuraTotalPrazoServ splits each service's base across the document's payment
                ' rows by payment kind, then repeats the split for the commission and for card
                ' fees.
                vSQL = vSQL & "SELECT     " & CRLF
                vSQL = vSQL & "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) AS CODFUNC,    " & CRLF
                vSQL = vSQL & "   HIMVITEM.SALAO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.CODIGO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.SERV ,    " & CRLF
                vSQL = vSQL & "   SUM(CASE        " & CRLF
                ' Style 112 gives yyyymmdd, and char(6) keeps yyyymm, so a cheque counts here only
                ' when it was received in a later month than its payment date.
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CHEQ' AND CONVERT(char(6), HIMVPAGT.DATA, 112) < CONVERT(char(6), HIMVPAGT.DATAREC, 112)  THEN            " & _
                              CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                ' The share is the base times this payment's VALOR over the document's VLPAGO: a
                ' base of 90, a payment of 60 and 120 paid give 45.00. A VLPAGO of 0 yields 0
                ' instead of a division by zero.
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END , 2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "   END) AS VlrChq,     " & CRLF
                vSQL = vSQL & "   SUM(CASE        " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CCRE' THEN            " & CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END , 2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "   END) AS VlrCre,     " & CRLF
                vSQL = vSQL & "   SUM(CASE        " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CDEB' THEN            " & CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0              " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END ,2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "   END) AS VlrDeb,    " & CRLF
                vSQL = vSQL & "   SUM(CASE        " & CRLF
                ' Only positive pending payments are counted, so amounts handed back to a client
                ' are left out.
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'PEND' AND COALESCE(HIMVPAGT.VALOR,0) > 0 THEN " & CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE ((COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0)) * COALESCE(HIMVCOMISS.PerServ, 1)  " & _
                              CRLF
                vSQL = vSQL & "            END ,2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "   END) AS VlrPen,   " & CRLF
                ' VlrPre takes the full base when a HIMVITEMPRE row for the same salon, service
                ' and document (through CODBAI) has a non-zero total.
                vSQL = vSQL & "   SUM(ROUND(       " & CRLF
                vSQL = vSQL & "      CASE           " & CRLF
                vSQL = vSQL & "         WHEN COALESCE(HIMVITEMPRE.VALOR_TOT, 0) <> 0 THEN " & CRLF
                vSQL = vSQL & "            (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "         ELSE 0         " & CRLF
                vSQL = vSQL & "      END ,2 ))  AS VlrPre,  " & CRLF
                ' VlrRec takes the full base only when there is no such HIMVITEMPRE row and
                ' nothing was paid on the document.
                vSQL = vSQL & "   SUM(ROUND(       " & CRLF
                vSQL = vSQL & "      CASE           " & CRLF
                vSQL = vSQL & "         WHEN COALESCE(HIMVITEMPRE.VALOR_TOT, 0) <> 0 THEN 0" & CRLF
                vSQL = vSQL & "         WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN " & CRLF
                vSQL = vSQL & "            (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "         ELSE 0         " & CRLF
                vSQL = vSQL & "      END ,2 ))  AS VlrRec,  " & CRLF
                vSQL = vSQL & "/*   AREA DE COMISSAO */    " & CRLF
                ' The commission columns repeat the value columns above, each share multiplied by
                ' the employee's rate over 100 before rounding.
                vSQL = vSQL & "   SUM(CASE         " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CHEQ' AND CONVERT(char(6), HIMVPAGT.DATA, 112) < CONVERT(char(6), HIMVPAGT.DATAREC, 112)  THEN           " & _
                              CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 " & CRLF
                vSQL = vSQL & "            , 2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "      END) AS VlrChqCom, " & CRLF
                vSQL = vSQL & "   SUM(CASE         " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CCRE' THEN           " & CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 " & CRLF
                vSQL = vSQL & "            , 2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "   END) AS VlrCreCom, " & CRLF
                vSQL = vSQL & "   SUM(CASE         " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CDEB' THEN           " & CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 " & CRLF
                vSQL = vSQL & "            ,2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "      END) AS VlrDebCom, " & CRLF
                vSQL = vSQL & "   SUM(CASE         " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'PEND' AND COALESCE(HIMVPAGT.VALOR,0) > 0 THEN " & CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE ((COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0)) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 " & CRLF
                vSQL = vSQL & "            ,2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "   END) AS VlrPenCom ,  " & CRLF
                vSQL = vSQL & "   SUM(ROUND( " & CRLF
                vSQL = vSQL & "      CASE" & CRLF
                vSQL = vSQL & "         WHEN COALESCE(HIMVITEMPRE.VALOR_TOT, 0) <> 0 THEN " & CRLF
                vSQL = vSQL & "         (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "         ELSE 0  " & CRLF
                vSQL = vSQL & "      END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 ,2  " & CRLF
                vSQL = vSQL & "        ))  AS VlrPreCom,  " & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "   SUM(ROUND( " & CRLF
                vSQL = vSQL & "      CASE" & CRLF
                vSQL = vSQL & "         WHEN COALESCE(HIMVITEMPRE.VALOR_TOT, 0) <> 0 THEN 0 " & CRLF
                vSQL = vSQL & "         WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "         ELSE 0  " & CRLF
                vSQL = vSQL & "      END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 ,2  " & CRLF
                vSQL = vSQL & "        ))  AS VlrRecCom,  " & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "/*   AREA DE TAXAS */     " & CRLF
                ' Card fees apply the card's TaxaAdm to the credit-card commission: a commission
                ' of 18.00 with a 3 per cent fee gives 0.54. Credit cards take the fee from
                ' TabCartao and debit cards from TabCartEle.
                vSQL = vSQL & "   SUM((CASE        " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CCRE' THEN           " & CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1)  " & _
                              CRLF
                vSQL = vSQL & "            END , 2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "      END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 )* TabCartao.TaxaAdm / 100 " & _
                              CRLF
                vSQL = vSQL & "   ) AS TxaCre,   " & CRLF
                vSQL = vSQL & "   SUM((CASE        " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CDEB' THEN           " & CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END , 2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "    END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 ) * TabCartEle.TaxaAdm / 100 " & _
                              CRLF
                vSQL = vSQL & "    ) AS TxaDeb   " & CRLF
                vSQL = vSQL & "INTO     " & CRLF
                vSQL = vSQL & "   ##ApuraTotalPrazoServ " & CRLF
                vSQL = vSQL & "FROM     " & CRLF
                vSQL = vSQL & "   HIMVITEM    " & CRLF
                ' HIMVITEMPRE links to the item through CODBAI, not CODIGO, matching the document
                ' that settled it.
                vSQL = vSQL & "   LEFT JOIN HIMVITEMPRE " & CRLF
                vSQL = vSQL & "      ON HIMVITEMPRE.SALAO  = HIMVITEM.SALAO AND " & CRLF
                vSQL = vSQL & "         HIMVITEMPRE.CODBAI = HIMVITEM.CODIGO AND " & CRLF
                vSQL = vSQL & "         HIMVITEMPRE.SERV   = HIMVITEM.SERV " & CRLF
                vSQL = vSQL & "   LEFT JOIN HIMVCORP       " & CRLF
                vSQL = vSQL & "      ON HIMVCORP.SALAO  = HIMVITEM.SALAO AND           " & CRLF
                vSQL = vSQL & "         HIMVCORP.CODIGO = HIMVITEM.CODIGO " & CRLF
                vSQL = vSQL & "   LEFT JOIN HIMVPAGT       " & CRLF
                vSQL = vSQL & "      ON HIMVITEM.SALAO  = HIMVPAGT.SALAO AND           " & CRLF
                vSQL = vSQL & "         HIMVITEM.CODIGO = HIMVPAGT.CODIGO  " & CRLF
                vSQL = vSQL & "   LEFT JOIN HIMVCOMISS         " & CRLF
                vSQL = vSQL & "      ON HIMVCOMISS.SALAO  = HIMVITEM.SALAO  AND      " & CRLF
                vSQL = vSQL & "         HIMVCOMISS.CODIGO = HIMVITEM.CODIGO AND           " & CRLF
                vSQL = vSQL & "         HIMVCOMISS.SERV   = HIMVITEM.SERV  " & CRLF
                vSQL = vSQL & "   LEFT JOIN HICDFUNC       " & CRLF
                vSQL = vSQL & "      ON HICDFUNC.SALAO = HIMVITEM.SALAO AND           " & CRLF
                vSQL = vSQL & "         HICDFUNC.CODIGO = COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC)  " & CRLF
                vSQL = vSQL & "   LEFT JOIN HIFUNSER       " & CRLF
                vSQL = vSQL & "      ON HIFUNSER.SALAO = HIMVITEM.SALAO AND           " & CRLF
                vSQL = vSQL & "         HIFUNSER.CODIGO = COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) AND            " & CRLF
                vSQL = vSQL & "         HIFUNSER.CodPrd = substring(HIMVITEM.SERV,1,2)    " & CRLF
                vSQL = vSQL & "   LEFT JOIN TabCartao       " & CRLF
                vSQL = vSQL & "      ON TabCartao.CodCart = HIMVPAGT.CodCart     " & CRLF
                vSQL = vSQL & "   LEFT JOIN TabCartEle       " & CRLF
                vSQL = vSQL & "      ON TabCartEle.CodCart = HIMVPAGT.CodCart     " & CRLF
                vSQL = vSQL & "   LEFT JOIN HICADSRV       " & CRLF
                vSQL = vSQL & "      ON HICADSRV.CODIGO = HIMVITEM.SERV  " & CRLF
                vSQL = vSQL & "WHERE    " & CRLF
                vSQL = vSQL & "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) <> '000' AND " & CRLF
                vSQL = vSQL & "   (       " & CRLF
                vSQL = vSQL & "      HIMVITEM.SALAO = @SALAO OR        " & CRLF
                vSQL = vSQL & "      @SALAO = '99'     " & CRLF
                vSQL = vSQL & "   ) AND      " & CRLF
                vSQL = vSQL & "   (       " & CRLF
                vSQL = vSQL & "      COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) = @CodFunc OR        " & CRLF
                vSQL = vSQL & "      @CodFunc = '000'     " & CRLF
                vSQL = vSQL & "   ) AND     " & CRLF
                ' A row is included when its item falls in the period or when it has a pending
                ' payment not yet received, so open pending amounts appear whatever their date.
                vSQL = vSQL & "   (      " & CRLF
                vSQL = vSQL & "      (          " & CRLF
                vSQL = vSQL & "         HIMVITEM.DATA >= @DtaIni AND           " & CRLF
                vSQL = vSQL & "         HIMVITEM.DATA <= @DtaFim        " & CRLF
                vSQL = vSQL & "      ) OR        " & CRLF
                vSQL = vSQL & "      (          " & CRLF
                vSQL = vSQL & "         HIMVPAGT.TIPO = 'PEND' AND          " & CRLF
                vSQL = vSQL & "         HIMVPAGT.DATAREC IS NULL        " & CRLF
                vSQL = vSQL & "      )     " & CRLF
                vSQL = vSQL & "   )  " & CRLF
                vSQL = vSQL & "GROUP BY " & CRLF
                vSQL = vSQL & "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) ,    " & CRLF
                vSQL = vSQL & "   HIMVITEM.SALAO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.CODIGO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.SERV " & CRLF
                vSQL = vSQL & "" & CRLF
                vSQL = vSQL & "/************************************************" & CRLF
                vSQL = vSQL & "   CALCULO DE RECEBIMENTO " & CRLF
                vSQL = vSQL & "************************************************/" & CRLF
                ' ##ApuraTotalPrazoServAnt starts from payments and selects them by receipt date
                ' within the period, giving amounts received now for sales that may lie outside
                ' it.
                vSQL = vSQL & "SELECT     " & CRLF
                vSQL = vSQL & "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) AS CODFUNC,    " & CRLF
                vSQL = vSQL & "   HIMVITEM.SALAO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.CODIGO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.SERV ,    " & CRLF
                vSQL = vSQL & "   SUM(CASE        " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CHEQ' AND CONVERT(char(6), HIMVPAGT.DATA, 112) < CONVERT(char(6), HIMVPAGT.DATAREC, 112)  THEN           " & _
                              CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                  " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END , 2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "   END) AS RecVlrChq,  " & CRLF
                vSQL = vSQL & "   SUM(CASE        " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CCRE' THEN           " & CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                  " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END , 2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "      END) AS RecVlrCre,  " & CRLF
                vSQL = vSQL & "   SUM(CASE        " & CRLF
                ' A pending payment counts when its payment month differs from its receipt month;
                ' an empty receipt date is compared as '000000', so an unreceived payment also
                ' differs.
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'PEND' AND CONVERT(char(6), HIMVPAGT.DATA, 112) <> COALESCE(CONVERT(char(6), HIMVPAGT.DATAREC, 112),'000000')  THEN           " & _
                              CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                 " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                  " & CRLF
                vSQL = vSQL & "               ELSE ((COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0)) * COALESCE(HIMVCOMISS.PerServ, 1)  " & _
                              CRLF
                vSQL = vSQL & "            END ,2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "      END) AS RecVlrPen ,  " & CRLF
                vSQL = vSQL & "/*   AREA DE COMISSAO */    " & CRLF
                vSQL = vSQL & "   SUM(CASE        " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CHEQ' AND CONVERT(char(6), HIMVPAGT.DATA, 112) < CONVERT(char(6), HIMVPAGT.DATAREC, 112)  THEN           " & _
                              CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                  " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1)  " & _
                              CRLF
                vSQL = vSQL & "            END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 " & CRLF
                vSQL = vSQL & "            , 2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "      END) AS RecVlrChqCom, " & CRLF
                vSQL = vSQL & "   SUM(CASE        " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'CCRE' THEN           " & CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                  " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 " & CRLF
                vSQL = vSQL & "            , 2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "      END) AS RecVlrCreCom, " & CRLF
                vSQL = vSQL & "   SUM(CASE        " & CRLF
                vSQL = vSQL & "      WHEN HIMVPAGT.TIPO = 'PEND' AND COALESCE(HIMVPAGT.VALOR,0) > 0 AND CONVERT(char(6), HIMVPAGT.DATA, 112) <> COALESCE(CONVERT(char(6), HIMVPAGT.DATAREC, 112),'000000') THEN           " & _
                              CRLF
                vSQL = vSQL & "         ROUND(             " & CRLF
                vSQL = vSQL & "            CASE                  " & CRLF
                vSQL = vSQL & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "               ELSE ((COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0)) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "            END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 " & CRLF
                vSQL = vSQL & "            ,2 )        " & CRLF
                vSQL = vSQL & "      ELSE 0    " & CRLF
                vSQL = vSQL & "      END) AS RecVlrPenCom, " & CRLF
                vSQL = vSQL & "/*   AREA DE TAXAS */    " & CRLF
                vSQL = vSQL & "   SUM((CASE        " & CRLF
                vSQL = vSQL & "       WHEN HIMVPAGT.TIPO = 'CCRE' THEN           " & CRLF
                vSQL = vSQL & "          ROUND(             " & CRLF
                vSQL = vSQL & "             CASE                 " & CRLF
                vSQL = vSQL & "                WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 " & CRLF
                vSQL = vSQL & "                ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) " & _
                              CRLF
                vSQL = vSQL & "             END , 2 )" & CRLF
                vSQL = vSQL & "       ELSE 0    " & CRLF
                vSQL = vSQL & "       END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 )" & CRLF
                vSQL = vSQL & "       * TabCartao.TaxaAdm / 100)  AS RecTxaCre     " & CRLF
                vSQL = vSQL & "INTO     " & CRLF
                vSQL = vSQL & "   ##ApuraTotalPrazoServAnt  " & CRLF
                vSQL = vSQL & "FROM     " & CRLF
                ' Starting from HIMVPAGT keeps every payment row in the period; the items,
                ' document and commission data are joined onto it.
                vSQL = vSQL & "   HIMVPAGT    " & CRLF
                vSQL = vSQL & "   LEFT JOIN HIMVITEM       " & CRLF
                vSQL = vSQL & "      ON HIMVITEM.SALAO  = HIMVPAGT.SALAO AND            " & CRLF
                vSQL = vSQL & "         HIMVITEM.CODIGO = HIMVPAGT.CODIGO     " & CRLF
                vSQL = vSQL & "   LEFT JOIN HIMVCORP       " & CRLF
                vSQL = vSQL & "      ON HIMVCORP.SALAO  = HIMVITEM.SALAO AND           " & CRLF
                vSQL = vSQL & "         HIMVCORP.CODIGO = HIMVITEM.CODIGO     " & CRLF
                vSQL = vSQL & "   LEFT JOIN HIMVCOMISS         " & CRLF
                vSQL = vSQL & "      ON HIMVCOMISS.SALAO  = HIMVITEM.SALAO  AND            " & CRLF
                vSQL = vSQL & "         HIMVCOMISS.CODIGO = HIMVITEM.CODIGO AND           " & CRLF
                vSQL = vSQL & "         HIMVCOMISS.SERV   = HIMVITEM.SERV      " & CRLF
                vSQL = vSQL & "   LEFT JOIN HICDFUNC       " & CRLF
                vSQL = vSQL & "      ON HICDFUNC.SALAO = HIMVITEM.SALAO AND            " & CRLF
                vSQL = vSQL & "         HICDFUNC.CODIGO = COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC)  " & CRLF
                vSQL = vSQL & "   LEFT JOIN HIFUNSER       " & CRLF
                vSQL = vSQL & "      ON HIFUNSER.SALAO = HIMVITEM.SALAO AND           " & CRLF
                vSQL = vSQL & "         HIFUNSER.CODIGO = COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) AND           " & CRLF
                vSQL = vSQL & "         HIFUNSER.CodPrd = substring(HIMVITEM.SERV,1,2)    " & CRLF
                vSQL = vSQL & "   LEFT JOIN TabCartao       " & CRLF
                vSQL = vSQL & "      ON TabCartao.CodCart = HIMVPAGT.CodCart     " & CRLF
                vSQL = vSQL & "   LEFT JOIN TabCartEle       " & CRLF
                vSQL = vSQL & "      ON TabCartEle.CodCart = HIMVPAGT.CodCart     " & CRLF
                vSQL = vSQL & "   LEFT JOIN HICADSRV       " & CRLF
                vSQL = vSQL & "      ON HICADSRV.CODIGO = HIMVITEM.SERV  " & CRLF
                vSQL = vSQL & "WHERE     " & CRLF
                vSQL = vSQL & "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) <> '000' AND " & CRLF
                vSQL = vSQL & "   (       " & CRLF
                vSQL = vSQL & "      HIMVPAGT.SALAO = @SALAO OR        " & CRLF
                vSQL = vSQL & "      @SALAO = '99'     " & CRLF
                vSQL = vSQL & "   ) AND        " & CRLF
                vSQL = vSQL & "   (       " & CRLF
                vSQL = vSQL & "      COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) = @CodFunc OR        " & CRLF
                vSQL = vSQL & "      @CodFunc = '000'     " & CRLF
                vSQL = vSQL & "   ) AND     " & CRLF
                vSQL = vSQL & "   (       " & CRLF
                ' Here the period filters on receipt date, where the other tables filter on item
                ' date.
                vSQL = vSQL & "      HIMVPAGT.DATAREC >= @DtaIni AND         " & CRLF
                vSQL = vSQL & "      HIMVPAGT.DATAREC <= @DtaFim     " & CRLF
                vSQL = vSQL & "   )   " & CRLF
                vSQL = vSQL & "GROUP BY " & CRLF
                vSQL = vSQL & "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) ,    " & CRLF
                vSQL = vSQL & "   HIMVITEM.SALAO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.CODIGO,     " & CRLF
                vSQL = vSQL & "   HIMVITEM.SERV     " & CRLF
                ' The whole procedure body goes in one batch because CREATE PROCEDURE takes the
                ' rest of its batch as its body.
                gSubExecutaSQL(TmpDB, vSQL)
                Call gFunSalvaParametro("gVersaoDBSalao", vVersao)
                TmpDB.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks the licence key stored in the current user's registry against this machine's
    ''' operating-system serial and an expiry date, sets gLic_DataUso and gLic_Modo, and returns
    ''' True when the licence holds. On failure it returns False with vTipoErro set to 2 and a
    ''' message in vMSG; on success neither is touched. The first time no key is found it writes a
    ''' 15-day trial key and returns True.
    ''' </summary>
    Public Function gSubVerificaNumSerie(ByVal vUserDB As String, ByVal vPassword As String, ByRef vMSG As String, ByRef vTipoErro As Int32) As Boolean
        'SISTEMA DE VALIDACAO DINAMICA DE CHAVES
        Dim vObjCol As System.Management.ManagementObjectCollection
        ' WMI's Win32_OperatingSystem class supplies the Windows serial number that every key is
        ' bound to.
        Dim vObjCompSrv As New System.Management.ManagementObjectSearcher("Select * from Win32_OperatingSystem")
        Dim vObj As System.Management.ManagementObject
        Dim vAux As String = ""
        Dim vNumSerie As String = ""
        vObjCol = vObjCompSrv.Get()
        ' If the query returns more than one object, the last one's serial is kept.
        For Each vObj In vObjCol
            gLic_WinSerial = vObj("SerialNumber").ToString
        Next
        Dim vUserID As String = "21140420" 'AAAAMMDD
        Dim vPassTec As String = "99"


        Dim vSerialAtu As String = gFunGeraChaveAcesso("00000-OEM-0000000-00000", vUserID, vPassTec)

        ' The reduced serial keeps the first five characters and the five ending one place before
        ' the last: for ABCDE12345XYZ (13 characters) the second piece starts at position 8 and
        ' gives 345XY, so the result is ABCDE345XY.
        gLic_SerialRed = gFunRetornaAlphaNum(gLic_WinSerial)
        gLic_SerialRed = Mid(gLic_SerialRed, 1, 5) & Mid(gLic_SerialRed, Len(gLic_SerialRed) - 5, 5)
        ' When the key or the value is absent, the value comes back as "" or Nothing, and a
        ' Nothing string equals "" in Visual Basic, so both cases take the first-run branch.
        vAux = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\VelbeZo", "SerialNumber", "")

        ' A new key is built from the machine serial with an expiry 15 days from now and mode
        ' "10", stored in the registry, and applied at once.
        If vAux = "" Then
            Dim vOldDate As Date = DateAdd(DateInterval.Day, 15, Now)
            Dim vSerial As String = gFunGeraChaveAcesso(gLic_WinSerial, Format(vOldDate, "yyyyMMdd"), "10")
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\VelbeZo", "SerialNumber", vSerial)
            gLic_DataUso = vOldDate
            gLic_Modo = "10"
            gFunVerificaModoLicenca()

            gSubVerificaNumSerie = True
            Exit Function
        End If

        Dim vAux02 As String
        Dim vDtaValidade As String
        Dim vTipLic As String

        ' The decrypted key is the 20-character layout built by gFunGeraChaveAcesso: serial
        ' characters at 1-3, 6-8, 13-14 and 19-20, day at 4-5, month at 9-10, mode at 11-12 and
        ' year at 15-18.
        vAux02 = Decrypt(vAux, gWordCrypt)
        ' The date parts are reassembled as yyyyMMdd so that the check and comparison below can
        ' treat it as text.
        vDtaValidade = Mid(vAux02, 15, 4) & Mid(vAux02, 9, 2) & Mid(vAux02, 4, 2)

        ' A year above 2200, a month above 12 or a day above 31 means the decrypted text is not a
        ' valid key, and the check fails before the serial is compared.
        If Val(Mid(vDtaValidade, 1, 4)) > 2200 Or Val(Mid(vDtaValidade, 5, 2)) > 12 Or Val(Mid(vDtaValidade, 7, 2)) > 31 Then
            vTipoErro = 2
            vMSG = "A Licença de uso foi violada."
            gSubVerificaNumSerie = False
            Exit Function
        End If

        ' The mode sits at positions 11-12 and the serial pieces at 1-3, 6-8, 13-14 and 19-20;
        ' joined they rebuild the ten-character reduced serial, which must equal this machine's.
        vTipLic = Mid(vAux02, 11, 2)
        vNumSerie = Mid(vAux02, 1, 3) & Mid(vAux02, 6, 3) & Mid(vAux02, 13, 2) & Mid(vAux02, 19, 2)

        If vNumSerie <> gLic_SerialRed Then
            vTipoErro = 2
            vMSG = "A Licença de uso não está habilitado para esta maquina."
            gSubVerificaNumSerie = False
            Exit Function
        End If

        ' Both sides are eight-digit yyyyMMdd strings, which order the same as the dates they
        ' hold, so the key is rejected only once its date is strictly before today; on the expiry
        ' day itself it still passes.
        If vDtaValidade < Format(Now, "yyyyMMdd") Then
            vTipoErro = 2
            vMSG = "A Licença de uso espirou, caso tenha interesse em adquirir o produto, entre em contato com a Contoso Software"
            gSubVerificaNumSerie = False
            Exit Function
        End If

        ' DateSerial receives the year, month and day as strings, which Option Strict Off converts
        ' to numbers.
        gLic_DataUso = DateSerial(Mid(vDtaValidade, 1, 4), Mid(vDtaValidade, 5, 2), Mid(vDtaValidade, 7, 2))

        gLic_Modo = vTipLic

        ' The mode read from the key decides gLic_TerProf through gFunVerificaModoLicenca.
        gFunVerificaModoLicenca()

        gSubVerificaNumSerie = True
    End Function

    ''' <summary>
    ''' Builds an encrypted licence key from a serial, an expiry date in yyyyMMdd and a
    ''' two-character mode; gSubVerificaNumSerie decrypts it with the same gWordCrypt and reads the
    ''' parts back by position.
    ''' </summary>
    Public Function gFunGeraChaveAcesso(ByVal vNumLic As String, ByVal vDtaVenc As String, ByVal vTipLic As String) As String
        Dim vAUX As String
        Dim vAtuData As Date
        vAUX = gFunRetornaAlphaNum(vNumLic)
        ' vDtaVenc must be eight digits in yyyyMMdd order, because its parts are taken at
        ' positions 1, 5 and 7.
        vAtuData = DateSerial(Mid(vDtaVenc, 1, 4), Mid(vDtaVenc, 5, 2), Mid(vDtaVenc, 7, 2))
        ' The serial is reduced to ten characters exactly as gLic_SerialRed is, so keys built here
        ' compare equal to that value on the same machine.
        vAUX = Mid(vAUX, 1, 5) & Mid(vAUX, Len(vAUX) - 5, 5)

        Dim vSerial As String
        ' The ten serial characters are interleaved with the date and mode into a 20-character
        ' string: three serial characters, day, three serial characters, month, mode, two serial
        ' characters, year, two serial characters. With reduced serial ABCDE345XY, day 05, month
        ' 11, year 2030 and mode 10 this gives ABC05DE3111045XY2030... before encryption, where
        ' positions 13-14 hold "45" and 19-20 hold "XY".
        vSerial = Mid(vAUX, 1, 3) & Format(vAtuData, "dd") & Mid(vAUX, 4, 3) & Format(vAtuData, "MM") & vTipLic & Mid(vAUX, 7, 2) & Format(vAtuData, "yyyy") & Mid(vAUX, 9, 2)
        vSerial = Crypt(vSerial, gWordCrypt)
        gFunGeraChaveAcesso = vSerial
    End Function

    ''' <summary>
    ''' Maps the licence mode to gLic_TerProf: "01" sets it to False, "10" and "99" set it to True,
    ''' and any other mode leaves the flag as it was.
    ''' </summary>
    Public Sub gFunVerificaModoLicenca()
        If gLic_Modo = "01" Then
            gLic_TerProf = False
        ElseIf gLic_Modo = "10" Then
            gLic_TerProf = True
        ElseIf gLic_Modo = "99" Then
            gLic_TerProf = True
        End If
    End Sub

End Module
