' Holds shared lookup codes and an in-memory cache of name/value settings backed by the
' SysParametro table. gFunPegaParametro answers from the cache when it can. Otherwise it reads the
' table, inserts the default when the row is missing, and caches whatever it returns.
' gFunSalvaParametro changes a cached value and writes it to the table unless the cache already
' held that same value. Both routines run under one lock and open their own connection with the
' appSettings UserID and the Password passed through Decrypt. Option Strict Off is what lets the
' Object default go straight into Trim and Replace.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Module modParametro
	
	'Códigos dos Projetos
	Public gAppPrjConta As Integer
	''' <summary>
	''' These project code variables are only declared here; nothing in this module assigns or reads
	''' them.
	''' </summary>
	Public gAppPrjVenda As Integer
	Public gAppPrjEstoque As Integer
	
	'Códigos do sistema de conta
	Public Const gCtaCtaBanco As String = "01"
	''' <summary>
	''' Account codes are two-character text and are compared as strings, so "01" and "1" are
	''' different codes.
	''' </summary>
	Public Const gCtaPoupanca As String = "C2"
	Public Const gCtaInvestimento As String = "C3"
	Public Const gCtaFornec As String = "03"
	Public Const gCtaProfis As String = "04"
	Public Const gCtaLoja As String = "05"
	Public Const gCtaCtaCartaoCredito As String = "06"
	Public Const gCtaEstoque As String = "07"
	Public Const gCtaCaixaPeq As String = "08"
	Public Const gCtaPermuta As String = "13"
	Public Const gCtaCaixaPeqUS As String = "18"
	Public Const gCtaCliente As String = "09"
	Public Const gCtaSubCta As String = "15"
	Public Const gCtaOutro As String = "99"
	Public Const gCtaAdiantamento As String = "A1"
	Public Const gCtaDocCobServico As String = "D2"
	Public Const gCtaDocSaiEstoque As String = "D3"
	Public Const gCtaDocCompDiverso As String = "D4"
	Public Const gCtaDocFatOperacao As String = "D5"
	Public Const gCtaDocVendDiverso As String = "D6"
	Public Const gCtaDocDiferenca As String = "D9"
	Public Const gCtaDocEntEstoque As String = "D1"
	Public Const gCtaDocNFCompra As String = "DB"
	Public Const gCtaDocPedVenda As String = "D7"
	Public Const gCtaDocNFVenda As String = "D8"
	Public Const gCtaDocNFVendaOrca As String = "DA"
	
	''' <summary>
	''' Two-letter type codes are kept apart from the account codes above, even where both are plain
	''' text.
	''' </summary>
	Public Const gTipCtaResultado As String = "RS"
	Public Const gTipCtaCaixaReal As String = "CX"
	Public Const gTipCtaContaPag As String = "CP"
	Public Const gTipCtaContaRec As String = "CR"
	Public Const gTipCtaCaixaDolar As String = "CD"
	Public Const gTipCtaOperacao As String = "OP"
	Public Const gTipCtaEstoque As String = "ES"
	
	'Códigos do sistema de Estoque
	Public Const gMovEntraMat As String = "ENTR"
	''' <summary>
	''' Movement codes are four characters here, while several in the account group below are
	''' shorter, such as "CV", "FAT" and "DEP".
	''' </summary>
	Public Const gMovComprMat As String = "COMP"
	Public Const gMovComprDif As String = "CPDF"
	Public Const gMovComprDiv As String = "CPRA"
	Public Const gMovComprDivDif As String = "CRDF"
	Public Const gMovSaidaMat As String = "SAID"
	Public Const gMovVendaMat As String = "VEND"
	Public Const gMovVendaDif As String = "VDDF"
	Public Const gMovTransMat As String = "TRAN"
	Public Const gMovTraVdMat As String = "TRVD"
	Public Const gMovAcertMat As String = "ACER"
	Public Const gMovComisVda As String = "COVD"
	Public Const gMovComisRes As String = "COV1"
	
	
	
	'Códigos de Movimentos do sistema de Conta
	Public Const gMovContaPagItem As String = "CPIT"
	Public Const gMovContaPag As String = "CPAG"
	Public Const gMovContaPagPago As String = "CPPG"
	Public Const gMovContaPagCheq As String = "CPCH"
	Public Const gMovContaPagTran As String = "CPTR"
	''' <summary>
	''' "TRAN" is shared by gMovTransMat, gMovContaTransfere and gMovContaTransfBanco. Other values
	''' are shared too, such as "BDTX", "CHPR", "FAT", "ENTR", "VEND", "ACER" and "CPRA". A code
	''' alone therefore does not tell which group it came from.
	''' </summary>
	Public Const gMovContaTransfere As String = "TRAN"
	Public Const gMovCartaoCredito As String = "CV"
	Public Const gMovCartaoCreditoTaxa As String = "BDTX"
	Public Const gMovFatura As String = "FAT"
	Public Const gMovChequePre As String = "CHPR"
	Public Const gMovChequeRea As String = "CHD1"
	Public Const gMovChequeDev As String = "CHDV"
	Public Const gMovDeposito As String = "DEP"
	Public Const gMovCash As String = "CASH"
	Public Const gMovJurosRecibo As String = "RJUR"
	Public Const gMovTrocoRecibo As String = "TROC"
	Public Const gMovCaixinhaRecibo As String = "REPQ"
	
	'Códigos de Documento
	Public Const gDocMovAcerto As String = "ACER"
	Public Const gDocMovEntrada As String = "ENTR"
	Public Const gDocMovVenda As String = "VEND"
	Public Const gDocMovPagar As String = "CPRA"
	Public Const gDocChequeEmit As String = "CHEQ"
	Public Const gDocChequeReceb As String = "CHPR"
	Public Const gDocChequeDepos As String = "CHDP"
	Public Const gDocFatReceb As String = "COBR"
	Public Const gDocFatDepos As String = "CODP"
	Public Const gDocBordNegCheque As String = "BDCH"
	Public Const gDocBordNegCartao As String = "BDCV"
	Public Const gDocBordNegCartaoTaxa As String = "BDTX"
	Public Const gDocFicDepChequeEfet As String = "FDCH"
	Public Const gDocFicDepChequeNaoEfet As String = "F1"
	Public Const gDocFatura As String = "FAT"
	Public Const gDocTransfBancaria As String = "TRFB"
	Public Const gDocRecibo As String = "RC"
	Public Const gDocChequeRecebido As String = "CH"
	Public Const gDocMovFinanceiro As String = "MVFI"
	
	'Código da movimentação
	Public Const gMovContaTransfBanco As String = "TRAN"
	
	''' <summary>
	''' Shared cache of settings. Entries fill indexes 0 to UBound-1 and the last slot stays empty,
	''' which is why every scan stops at UBound - 1.
	''' </summary>
	Public gParametro() As gStruParametro
	''' <summary>
	''' Both routines lock on this object, so cache reads, array growth and database writes from
	''' different threads never interleave. The lock is held across the database round trip.
	''' </summary>
	Private ReadOnly gParametroLock As New Object
	Public Const gBdgEstoque As Integer = 1
	
	Public Const gHisEstoqueCompra As Integer = 6
	
	''' <summary>
	''' One cached setting: the name as the caller passed it, and its value as text.
	''' </summary>
	Public Structure gStruParametro
		Dim Parametro As String
		Dim Valor As String
	End Structure
	
	
    ''' <summary>
    ''' Returns a setting's value. An Integer default makes the result numeric through Val, while
    ''' any other default makes the result the stored text. A name that is not in the table gets the
    ''' default inserted and cached.
    ''' </summary>
    Public Function gFunPegaParametro(ByVal vParametro As String, ByVal vDefault As Object) As Object
        Dim wCount As Integer
        Dim wAchou As Boolean
        Dim wVal As Object
        Dim ConP As SqlConnection
        Dim wUserID As String
        Dim wSenha As String
        Dim wDR As SqlDataReader
        Dim wSQL As String

        ' The whole lookup runs under the lock, so two threads missing the same name cannot both
        ' add it to the array.
        SyncLock gParametroLock
        wVal = vbNull
        wAchou = False

        If Not gParametro Is Nothing Then
            ' Names match ignoring case and surrounding spaces, so " taxa" finds an entry cached
            ' as "TAXA".
            For wCount = 0 To UBound(gParametro) - 1
                If Trim(UCase(gParametro(wCount).Parametro)) = Trim(UCase(vParametro)) Then
                    wAchou = True
                    'Pode ser utilizado somente como INTEIROS
                    If VarType(vDefault) = vbInteger Then
                        ' Val takes the leading number and returns a Double: "12" gives 12 and ""
                        ' gives 0. So an Integer default produces a Double result on cache hits.
                        wVal = Val(gParametro(wCount).Valor)
                    Else
                        wVal = gParametro(wCount).Valor
                    End If
                    Exit For
                End If
            Next
        Else
            ' The first call creates a one-slot array; the growth below then makes room for the
            ' first entry.
            ReDim gParametro(0)
        End If

        ' Every branch below caches the name, so a later call for it never reaches the database
        ' again in this process, whatever happened here.
        If Not wAchou Then
            ConP = New SqlConnection

            wUserID = System.Configuration.ConfigurationManager.AppSettings("UserID").Trim
            ' The connection is opened per call with credentials read from appSettings each time,
            ' not kept open between calls.
            wSenha = Decrypt(System.Configuration.ConfigurationManager.AppSettings("Password").Trim, gWordCrypt)

            If gSubAbreDatabase(wUserID, wSenha, ConP) Then
                wDR = Nothing
                ' The table is queried with the trimmed name and single quotes doubled, so a name
                ' containing ' still forms a valid literal.
                wSQL = "SELECT Valor FROM SysParametro WHERE Parametro = '" & Replace(Trim(vParametro), "'", "''") & "'"
                If gSubOpenDynaset(ConP, wSQL, wDR) Then
                    If wDR.Read Then
                        ' Growth example: after ReDim gParametro(0) the UBound is 0. Preserve
                        ' raises it to 1, the entry goes into index 0, and slot 1 stays empty for
                        ' the next growth.
                        ReDim Preserve gParametro(UBound(gParametro) + 1)
                        gParametro(UBound(gParametro) - 1).Parametro = vParametro
                        gParametro(UBound(gParametro) - 1).Valor = gFunMostra(wDR, "Valor", "")

                        If VarType(vDefault) = vbInteger Then
                            ' Same conversion as for a cache hit, applied to the value just read.
                            wVal = Val(gFunMostra(wDR, "Valor", ""))
                        Else
                            wVal = gFunMostra(wDR, "Valor", "")
                        End If

                        wDR.Close()
                    Else
                        wDR.Close()
                        ' A missing row is created with the default turned into text, so an
                        ' Integer 5 is stored as "5".
                        wSQL = "INSERT INTO SysParametro (Parametro, Valor) VALUES ('" & Replace(Trim(vParametro), "'", "''") & "','" & Replace(Trim(vDefault), "'", "''") & "')"
                        gSubExecutaSQL(ConP, wSQL)
                        ReDim Preserve gParametro(UBound(gParametro) + 1)
                        gParametro(UBound(gParametro) - 1).Parametro = vParametro
                        gParametro(UBound(gParametro) - 1).Valor = Trim(vDefault)
                        ' The first miss returns vDefault as passed, for example Integer 5. Later
                        ' hits return Val("5"), a Double.
                        wVal = vDefault
                    End If
                Else
                    ' If the query cannot run, the default is cached but not written, so the table
                    ' is not consulted again for this name.
                    ReDim Preserve gParametro(UBound(gParametro) + 1)
                    gParametro(UBound(gParametro) - 1).Parametro = vParametro
                    gParametro(UBound(gParametro) - 1).Valor = Trim(vDefault)
                    wVal = vDefault
                End If

                ' The connection is closed only on the branch where gSubAbreDatabase succeeded.
                ConP.Close()
            Else
                ' If the connection fails, the default is cached in memory only and nothing is
                ' written to the table.
                ReDim Preserve gParametro(UBound(gParametro) + 1)
                gParametro(UBound(gParametro) - 1).Parametro = vParametro
                gParametro(UBound(gParametro) - 1).Valor = Trim(vDefault)
                wVal = vDefault
            End If
        End If

        End SyncLock
        gFunPegaParametro = wVal
    End Function
	
	''' <summary>
	''' Stores a setting. The table is written unless the cache already holds exactly this trimmed
	''' value.
	''' </summary>
	Public Sub gFunSalvaParametro(ByVal vParametro As String, ByVal vValor As String)
		Dim wCount As Integer
		Dim wAchou As Boolean
		
		Dim ConP As SqlConnection
		Dim wUserID As String
		Dim wSenha As String
		Dim wSQL As String
		
		SyncLock gParametroLock
		wAchou = False
		
		If Not gParametro Is Nothing Then
			For wCount = 0 To UBound(gParametro) - 1
				If Trim(UCase(gParametro(wCount).Parametro)) = Trim(UCase(vParametro)) Then
					' A differing cached value is replaced, and the loop goes on because wAchou
					' stays False; that later sends the update to the table.
					If gParametro(wCount).Valor <> Trim(vValor) Then
						gParametro(wCount).Valor = Trim(vValor)
					Else
						' An unchanged value skips the database entirely.
						wAchou = True
						Exit For
					End If
				End If
			Next 
		Else
			' A name that is not cached is written to the table but not added here; the next
			' gFunPegaParametro call loads it from the table.
			ReDim gParametro(0)
		End If
		
		' If the connection fails, the cache may already hold the new value while the table keeps
		' the old one, and no error is returned.
		If Not wAchou Then
			ConP = New SqlConnection
			
            wUserID = System.Configuration.ConfigurationManager.AppSettings("UserID").Trim
            wSenha = Decrypt(System.Configuration.ConfigurationManager.AppSettings("Password").Trim, gWordCrypt)
			
			If gSubAbreDatabase(wUserID, wSenha, ConP) Then
				wSQL = ""
				' One batch covers both cases: INSERT when no row has this name, otherwise UPDATE.
				' Quotes are doubled as in the lookup.
				wSQL = wSQL & "IF NOT EXISTS (SELECT * FROM SysParametro WHERE Parametro = '" & Replace(Trim(vParametro), "'", "''") & "') "
				wSQL = wSQL & "   INSERT INTO SysParametro (Parametro, Valor) VALUES ('" & Replace(Trim(vParametro), "'", "''") & "','" & Replace(Trim(vValor), "'", "''") & "')"
				wSQL = wSQL & "ELSE "
				wSQL = wSQL & "   UPDATE SysParametro SET Valor = '" & Replace(Trim(vValor), "'", "''") & "' WHERE Parametro = '" & Replace(Trim(vParametro), "'", "''") & "'"
				
				gSubExecutaSQL(ConP, wSQL)
				
				' The connection is closed only after a successful open, as in gFunPegaParametro.
				ConP.Close()
			End If
		End If
		End SyncLock
	End Sub
End Module
