Imports System.Data
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports System.Management
Imports System.Text
Imports System.IO
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Configuration
Imports System.Web

Module modDB
    ' Sessões
    Public gSession() As gStruSession
    Structure gStruSession
        Dim Endereco As String
        Dim UserID As String
        Dim UserName As String
        Dim Password As String
        Dim CodModelo As Int32
        Dim Open As Boolean
        Dim Locked As Boolean
    End Structure
    Public gServerName As String
    Public gDtabaseName As String
    Public gServerNameDados As String
    Public gDtabaseNameDados As String
    Public gCurrentURL As String : ' Página que está fazendo o BindGrid
    Public Const gQtdMaxLinha As Integer = 10
    Public gsErro As String
    Public gTela As Object
    Public gVer_maior As Integer, _
           gVer_menor As Integer, _
           gVer_buid As Integer, _
           gVer_revision As Integer
    Public gLic_DataUso As Date
    Public gLic_DataAtu As Date
    Public gLic_Modo As String
    Public gLic_WinSerial As String
    Public gLic_SerialRed As String
    Public gLic_TerProf As Boolean

    Public Function gFunLike(ByVal vCampo As String, ByVal vValor As String) As Object
        '-----------------------------------------------------------------------------------
        'Descrição: Trata Like dos SQLs agrupando todos os campos despresando os AND ou OR
        '      obs: dê preferência a sua utilização ao invés de verificar se tem ([",()]) *<
        '           no campo qdo está parametrizando a pesquisa
        '  Versão: 1.00 - 17/07/2003
        '-----------------------------------------------------------------------------------
        Dim sTemp As String, sTemp2 As String, i As Integer
        
        vValor = Trim(vValor)
        sTemp = ""
        sTemp2 = ""
        i = 1
        sTemp2 = "("
        
        Do While InStr(vValor, " ")
            sTemp = Mid$(vValor, 1, InStr(vValor, " ") - 1)
            vValor = Mid$(vValor, InStr(vValor, " ") + 1)
            
            If i = 1 Then
                If Len(Trim(sTemp)) <= 3 Then
                    sTemp2 = sTemp2 & " " & vCampo & " like '" & gFunTrataAspa(sTemp) & "%' and "
                Else
                    sTemp2 = sTemp2 & " " & vCampo & " like '%" & gFunTrataAspa(sTemp) & "%' and "
                End If
            Else
                sTemp2 = sTemp2 & " " & vCampo & " like '%" & gFunTrataAspa(sTemp) & "%' and "
            End If
            i = i + 1
        Loop
        sTemp = Trim(vValor)
        
        If i = 1 Then
            If Len(Trim(sTemp)) <= 2 Then
                sTemp2 = sTemp2 & " " & vCampo & " like '" & gFunTrataAspa(sTemp) & "%' "
            Else
                sTemp2 = sTemp2 & " " & vCampo & " like '%" & gFunTrataAspa(sTemp) & "%' "
            End If
        Else
            sTemp2 = sTemp2 & " " & vCampo & " like '%" & gFunTrataAspa(sTemp) & "%' "
        End If
        sTemp2 = sTemp2 & ")"
        gFunLike = sTemp2
    End Function

    Public Sub gSubBindGridView(ByVal vGrid As Web.UI.WebControls.GridView, ByVal vViewState As Object, ByVal vSession As Object)
        '----------------------------------------------------------------------------------------------
        'Descrição: monta DataView com Select, From, Order, Where passada via viewstate como parametro
        '      obs: 
        'Parâmetro:
        '   Entrada: viewstate, session("userid", "password")
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00
        '          1.01 - 12/12/2007 - pega user e senha da session
        '          1.02 - 13/12/2007 - grava dataset em uma session (pode ser que resolva) 
        '----------------------------------------------------------------------------------------------
        Dim DbSys As SqlConnection = Nothing
        Dim Str_SQL As String
        Dim Str_Select As String
        Dim Str_From As String
        Dim Str_Where As String
        Dim Str_Order As String
        Dim dataSet As New DataSet
        Dim dataAdapter As New SqlDataAdapter
        Dim dataCmd As New SqlCommand
                   
        Str_Where = Trim(vViewState("WHERE"))
        Str_From = vViewState("FROM")
        Str_Select = vViewState("SELECT")
        Str_Order = vViewState("ORDER")
        
        'abrir o banco
        If gSubAbreDatabase(vSession("UserID"), vSession("Password"), DbSys) = False Then
            Exit Sub
        End If

        HttpContext.Current.Session("dataset") = dataSet
        
        Str_SQL = ""
        Str_SQL = Str_SQL & "SELECT "
        'SELECT
        Str_SQL = Str_SQL & "  " & Str_Select & " "
        'FROM
        Str_SQL = Str_SQL & "  " & Str_From & " "
        'WHERE
        Str_SQL = Str_SQL & "  " & Str_Where & " "
        'ORDER
        Str_SQL = Str_SQL & "  " & Str_Order & " "
        Try
        dataCmd.Connection = DbSys
        dataCmd.CommandText = Str_SQL
        dataAdapter.SelectCommand = dataCmd
        dataAdapter.Fill(dataSet, "Table")
      
        If Not dataSet.Tables("Table") Is Nothing Then
            vGrid.DataSource = dataSet.Tables("Table").DefaultView
            If Not (dataSet.Tables("Table").GetChanges() Is Nothing) Then
            Else
            End If
        Else
            vGrid.DataSource = Nothing
        End If
        vGrid.DataBind()
        Finally
            DbSys.Close()
        End Try

    End Sub

    Public Sub gSubBindCombo(ByVal NomeCombo As Web.UI.WebControls.DropDownList, _
                             ByVal vSql As String, _
                             ByVal Campo As String, _
                             ByVal Valor As String, _
                             ByVal vSession As Object)
        '-----------------------------------------------------------------------------------
        'Descrição: bind um combo com a string sql, campo a ser mostrado e campo valor
        '      obs: coloca opção todos com -1 
        'Parâmetro:
        '   Entrada: nome do combo, sql, campo, valor
        '  Retorno: 
        '  Versão: 1.00
        '          1.01 - 12/12/2007 - Pega user e senha da session
        '          1.02 - 13/12/2007 - grava dataset em uma session (pode ser que resolva) 
        '----------------------------------------------------------------------------------
        Dim DbSys As SqlConnection = Nothing
        Dim dataSet As New DataSet
        Dim dataAdapter As New SqlDataAdapter
        Dim dataCmd As New SqlCommand
        
        'abrir o banco
        If gSubAbreDatabase(vSession("UserID"), vSession("Password"), DbSys) = False Then
            Exit Sub
        End If
        
        HttpContext.Current.Session("dataset") = dataSet

        Try
        dataCmd.Connection = DbSys
        dataCmd.CommandText = vSql
        dataAdapter.SelectCommand = dataCmd
        dataAdapter.Fill(dataSet, "Table")
        

        If Not dataSet.Tables("Table") Is Nothing Then
            With NomeCombo
                .Items.Add(New Web.UI.WebControls.ListItem("--Todos--", -1))
                .AppendDataBoundItems = True
                .DataSource = dataSet.Tables(0)
                .DataTextField = Campo
                .DataValueField = Valor
                .DataBind()
                .Visible = True
            End With
        Else
            NomeCombo.DataSource = Nothing
        End If
        Finally
            DbSys.Close()
        End Try
    End Sub

    Public Sub gSubBindComboCrypt(ByVal NomeCombo As Web.UI.WebControls.DropDownList, _
                                   ByVal vSql As String, _
                                   ByVal Campo As String, _
                                   ByVal Valor As String, _
                                   ByVal vSession As Object, _
                                   Optional ByVal vFla_Todos As Boolean = False, _
                                   Optional ByVal vFla_NaoMostra As Boolean = False)
        '-----------------------------------------------------------------------------------
        'Descrição: bind um combo com a string sql -> cada caracter encriptado 
        '      obs: colocada opções todos (vFla_Todos = True) e nao mostrar (vFla_NaoMostra = True), 
        'pode ser passado qualquer flag que é True
        'Parâmetro:
        '   Entrada: nome do combo, sql, campo, valor(variável que possui key)
        '  Retorno: 
        '  Versão: 1.00
        '          1.01 - 12/12/2007 - Pega user e senha da session
        '          1.02 - 13/12/2007 - grava dataset em uma session (pode ser que resolva)
        '          1.03 - 12/04/2008 - inclusão da opção TODOS
        '          1.04 - 12/04/2008 - Inclusão da opção Não Mostrar
        '----------------------------------------------------------------------------------
        Dim DbSys As SqlConnection = Nothing
        Dim Query As SqlDataReader

        If gSubAbreDatabase(vSession("UserID"), vSession("Password"), DbSys) = False Then
            Exit Sub
        End If
            
        Query = Nothing

        If gSubOpenDynaset(DbSys, vSql, Query) = False Then
            DbSys.Close()
            Exit Sub
        End If
          
        If vFla_Todos = True Then
            NomeCombo.Items.Add(New Web.UI.WebControls.ListItem("----Todos----", -1))
        End If

        If vFla_NaoMostra = True Then
            NomeCombo.Items.Add(New Web.UI.WebControls.ListItem("(Não mostrar)", -2))
        End If
        While Query.Read
            NomeCombo.Items.Add(New Web.UI.WebControls.ListItem(gFunMostra(Query, Campo, ""), Crypt(gFunMostra(Query, Valor, ""), vSession("key"))))
        End While
        Query.Close()
        DbSys.Close()
    End Sub

    Public Function gFunExists(ByVal vDbSys As SqlConnection, ByVal vSQL As String) As Boolean
        '-----------------------------------------------------------------------------------
        'Descrição: verifica se existe um registro no banco 
        '  Chamada:
        '      obs: 
        'Parâmetro:
        '   Entrada: vDbSys - variável de database
        '            vSQL - select
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00
        '----------------------------------------------------------------------------------
        Dim Query As SqlDataReader = Nothing
    
        If gSubOpenDynaset(vDbSys, vSQL, Query) = True Then
            If Query.HasRows = True Then
                'existe o registro
                Query.Close()
                gFunExists = True
            Else
                Query.Close()
                gFunExists = False
            End If
        Else
            gFunExists = False
        End If
    End Function

    Public Function gFunSeekSession(ByVal vEndereco As String) As Integer
        '-----------------------------------------------------------------------------------
        'Descrição: pega o índice de session
        '  Chamada: gFunSeekSession(Request.UserHostAddress)
        '      obs: utilizaddo para controle da session
        'Parâmetro:
        '   Entrada: Request.UserHostAddress - número do IP
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00
        '----------------------------------------------------------------------------------
        Dim Ind As Integer

        For Ind = 0 To UBound(gSession) - 1
            If UCase(gSession(Ind).Endereco) = UCase(vEndereco) Then
                gFunSeekSession = Ind
                Exit Function
            End If
        Next Ind
        gFunSeekSession = -1
    End Function

    Public Function gSubExecutaSQL(ByVal vDbSys As SqlConnection, ByVal vSQL As String) As Boolean
        '-----------------------------------------------------------------------------------
        'Descrição: executa um comando SQL
        '  Chamada: If gSubExecutaSQL(DbSys, SQL) = False Then
        '      obs: abertura de banco
        'Parâmetro:
        '   Entrada: vDbSys - variável de database
        '            vSQL - delete, update ou insert
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00
        '----------------------------------------------------------------------------------
        Dim Cmd As SqlCommand = Nothing

        gSubExecutaSQL = True

        Try
            Cmd = New SqlCommand(vSQL, vDbSys)
            Cmd.CommandTimeout = 1200
            Cmd.ExecuteNonQuery()
        Catch vError As SqlException
            gsErro = vError.Message
            gSubExecutaSQL = False
        Catch vError As Exception
            gsErro = vError.Message
            gSubExecutaSQL = False
        End Try
    End Function

    Public Function gSubOpenDynaset(ByVal vDbSys As SqlConnection, ByVal vSQL As String, ByRef vQuery As SqlDataReader) As Boolean
        '-----------------------------------------------------------------------------------
        'Descrição: um select
        '  Chamada: If gSubOpenDynaset(DbSys, SQL, Query) = False Then
        '      obs: abertura de banco
        'Parâmetro:
        '   Entrada: vDbSys - variável de database
        '            vSQL - select
        '             vQuery - reader
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00
        '----------------------------------------------------------------------------------
        Dim Cmd As SqlCommand = Nothing

        If vQuery IsNot Nothing Then
            If Not vQuery.IsClosed Then
                vQuery.Close()
            End If
        End If

        gSubOpenDynaset = True

        Try
            Cmd = New SqlCommand(vSQL, vDbSys)
            Cmd.CommandTimeout = 120
            vQuery = Cmd.ExecuteReader()
        Catch vError As SqlException
            showErrors(vError)
            gSubOpenDynaset = False
        Catch vError As Exception
            gsErro = vError.Message
            gSubOpenDynaset = False
        End Try
    End Function

    Public Function gSubOpenDataSet(ByVal vDbSys As SqlConnection, ByVal vSQL As String, ByRef vQuery As DataSet, ByVal vNomTab As String) As Boolean
        '-----------------------------------------------------------------------------------
        'Descrição: um select p/ gerar gráfico
        '  Chamada: If gSubOpenDataSet(DbSys, SQL, Query, NomTab) = False Then
        '      obs: abertura de banco
        'Parâmetro:
        '   Entrada: vDbSys - variável de database
        '            vSQL - select
        '             vQuery - dataset
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00
        '----------------------------------------------------------------------------------
        Dim Cmd As New SqlCommand(vSQL, vDbSys)
        Dim myDataAdapter As New SqlDataAdapter
        
        myDataAdapter.SelectCommand = Cmd

        gSubOpenDataSet = True

        Try
            myDataAdapter.Fill(vQuery, vNomTab)
        Catch vError As SqlException
            showErrors(vError)
            gSubOpenDataSet = False
        Catch vError As Exception
            gsErro = vError.Message
            gSubOpenDataSet = False
        End Try
    End Function

    Public Function gSubOpenSnapshot(ByVal vDbSys As SqlConnection, ByVal vSQL As String, ByRef vQuery As SqlDataReader) As Boolean
        '-----------------------------------------------------------------------------------
        'Descrição: um select
        '  Chamada: If gSubOpenSnapshot(DbSys, SQL, Query) = False Then
        '      obs: abertura de banco
        'Parâmetro:
        '   Entrada: vDbSys - variável de database
        '            vSQL - select
        '             vQuery - reader
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00
        '----------------------------------------------------------------------------------
        Dim Cmd As SqlCommand = Nothing

        If vQuery IsNot Nothing Then
            If Not vQuery.IsClosed Then
                vQuery.Close()
            End If
        End If
        
        gSubOpenSnapshot = True
        
        Try
            Cmd = New SqlCommand(vSQL, vDbSys)
            vQuery = Cmd.ExecuteReader(CommandBehavior.SingleResult)
        Catch vError As SqlException
            showErrors(vError)
            gSubOpenSnapshot = False
        Catch vError As Exception
            gsErro = vError.Message
            gSubOpenSnapshot = False
        End Try
    End Function

    Public Sub ShowErrors(ByVal e As SqlException)
        '-----------------------------------------------------------------------------------
        'Descrição: mostra mensagem de erro
        '  Chamada: ShowErrors(vError)
        '      obs: elimina todos menos a razão do erro
        'Parâmetro:
        '   Entrada: Erro
        '  Versão: 1.00
        '----------------------------------------------------------------------------------
        Dim myException As SqlException
        Dim myError As SqlError
        Dim myErrorMessage As StringBuilder

        ' Loop por todos erros tratando uma exceção do tipo SQLError

        myException = e
            
        myErrorMessage = New StringBuilder
        ' We can get more information.
        If e.InnerException IsNot Nothing Then
            gsErro = e.InnerException.ToString()
        End If
            
        ' Looping through all of the errors  
        For Each myError In myException.Errors
                
            ' Add the error's message to a string.     
            myErrorMessage.Append(vbCr & " Message   : " & myError.Message)
            myErrorMessage.Append(vbCr & " Source    : " & myError.Source)
                
            ' Save the results to a label.
            gsErro = myErrorMessage.ToString()
                
            ' Set the string to String.Empty for the next iteration, 
            ' or it will accumulate.
            myErrorMessage.Remove(0, myErrorMessage.Length)
        Next myError
    End Sub

    Public Function gFunMostra(ByVal vQuery As SqlDataReader, ByVal vCampo As Object, ByVal vDefault As Object) As Object
        '-----------------------------------------------------------------------------------
        'Descrição: coloca o valor dos select no campo desejado
        '  Chamada: gFunMostra(Query, "CampoX", "")
        '      obs: abertura de banco
        'Parâmetro:
        '   Entrada: vQuery - reader, Campo - campo desejado do reader, valor default''
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00
        '----------------------------------------------------------------------------------
        If vQuery.IsDBNull(vQuery.GetOrdinal(vCampo)) = True Then
            gFunMostra = vDefault
        ElseIf VarType(vQuery.GetValue(vQuery.GetOrdinal(vCampo))) = VariantType.Char Or _
            VarType(vQuery.GetValue(vQuery.GetOrdinal(vCampo))) = vbString Then
            gFunMostra = RTrim(vQuery.GetValue(vQuery.GetOrdinal(vCampo)))
        Else
            gFunMostra = vQuery.GetValue(vQuery.GetOrdinal(vCampo))
        End If
    End Function

    Public Function gFunMostraView(ByVal vQuery As Object, ByVal vCampo As Object, ByVal vDefault As Object) As Object
        '-----------------------------------------------------------------------------------
        'Descrição: coloca o valor dos dataset no campo desejado
        '  Chamada: gFunMostra(Query, "CampoX", "")
        '      obs: abertura de banco
        'Parâmetro:
        '   Entrada: vQuery - dataview, Campo - campo desejado do reader, valor default''
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00
        '----------------------------------------------------------------------------------
        If VarType(vQuery.Item(vCampo)) = VariantType.Null Then
            gFunMostraView = vDefault
        ElseIf VarType(vQuery.Item(vCampo)) = VariantType.Char Or _
            VarType(vQuery.Item(vCampo)) = VariantType.String Then
            gFunMostraView = RTrim(vQuery.Item(vCampo))
        Else
            gFunMostraView = vQuery.Item(vCampo)
        End If
    End Function

    Public Function gSubAbreDatabase(ByVal vUserID As String, ByVal vPassword As String, ByRef vDbSys As SqlConnection) As Boolean
        '-----------------------------------------------------------------------------------
        'Descrição: abre database
        '  Chamada: If gSubAbreDatabase(app.userid, app.password) = False Then
        '      obs: abertura de banco
        'Parâmetro:
        '   Entrada: UserID e Password
        '            vDbSys - variável de database
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00#
        '-----------------------------------------------------------------------------------
        Dim ConeSys As String
        
        If vUserID = "WinMode" Then
            ConeSys = "data source=.\SQLEXPRESS;Integrated Security=SSPI;AttachDBFilename=|DataDirectory|\SalaoCabNW.mdf;User Instance=true"
        Else
            gServerName = ConfigurationManager.AppSettings("ServerName").Trim
            gDtabaseName = ConfigurationManager.AppSettings("DataBaseName").Trim
            Dim csb As New SqlConnectionStringBuilder()
            csb.DataSource = gServerName
            csb.UserID = vUserID
            csb.Password = vPassword
            csb.InitialCatalog = gDtabaseName
            ConeSys = csb.ConnectionString
        End If
                     
        gSubAbreDatabase = True

        Try
            vDbSys = New SqlConnection(ConeSys)
            vDbSys.Open()
        Catch vError As SqlException
            gsErro = vError.Message
            gSubAbreDatabase = False
        Catch vError As Exception
            gsErro = vError.Message
            gSubAbreDatabase = False
        End Try
    End Function

    Public Function gSubAbreDatabaseDados(ByVal vUserID As String, ByVal vPassword As String, ByRef vDbSys As SqlConnection) As Boolean
        '-----------------------------------------------------------------------------------
        'Descrição: abre database de dados
        '  Chamada: If gSubAbreDatabase(app.userid, app.password) = False Then
        '      obs: abertura de banco
        'Parâmetro:
        '   Entrada: UserID e Password
        '            vDbSys - variável de database
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00#
        '-----------------------------------------------------------------------------------
        Dim ConeSys As String
        
        If vUserID = "" Or vPassword = "" Then
            gsErro = "Sessão expirada"
            gSubAbreDatabaseDados = False
            Exit Function
        End If
        
        gServerNameDados = ConfigurationManager.AppSettings("ServerNameDados").Trim
        gDtabaseNameDados = ConfigurationManager.AppSettings("DataBaseNameDados").Trim

        ConeSys = "server=" & gServerNameDados & ";User ID=" & vUserID & ";Password=" & vPassword & ";database=" & gDtabaseNameDados & ""
        
        gSubAbreDatabaseDados = True

        Try
            vDbSys = New SqlConnection(ConeSys)
            vDbSys.Open()
        Catch vError As SqlException
            gsErro = vError.Message
            gSubAbreDatabaseDados = False
        Catch vError As Exception
            gsErro = vError.Message
            gSubAbreDatabaseDados = False
        End Try
    End Function

    Public Function gFunPegaPalDelimitado(ByRef rsPalavra As String, ByVal Delimitador As String) As String
        '----------------------------------------------------------------------------------------------
        'Descrição: pega o primeiro parametro de uma texto e retira da palavra original
        '      obs: 
        'Parâmetro:
        '   Entrada: texto com delimitador
        '  Retorno: texto sem delimitador
        '                     não haverá delimitador  zerea variável de entrada
        '       Erro:

        '  Versão: 1.00
        '----------------------------------------------------------------------------------------------
        If Delimitador = "" Then
            Delimitador = ";"
        End If
        If InStr(rsPalavra, Delimitador) > 0 Then
            gFunPegaPalDelimitado = Mid$(rsPalavra, 1, InStr(rsPalavra, Delimitador) - 1)
            rsPalavra = Mid$(rsPalavra, InStr(rsPalavra, Delimitador) + 1)
        Else
            gFunPegaPalDelimitado = rsPalavra
            rsPalavra = ""
        End If
    End Function

    Public Function gFunInsertUpdate(ByVal vsTexto As String, ByVal vUpdate As Integer) As String
        '-------------------------------------------------------------------------------------------------
        'Descrição: gera campos e valores para insert ou update
        '   Delimitador - campo = valor; 
        '      obs: o último possui ;\0, ou seja chr(0) para garantir o select em banco (acerto como FoxPro)   
        'Parâmetro:
        '   Entrada: texto com campos e valores
        '  Retorno: String para SQL
        '  Versão: 1.00
        '----------------------------------------------------------------------------------------------------
        Dim sTemp As String, sTemp2 As String, i As Integer
        Dim vCampo() As String
        Dim vValor(0) As String
        
        sTemp = ""
        sTemp2 = vsTexto
        ReDim vCampo(0)
        Do While InStr(sTemp2, ";" & Chr(0)) > 0
            ReDim Preserve vCampo(UBound(vCampo) + 1)
            ReDim Preserve vValor(UBound(vValor) + 1)
            
            sTemp = Mid$(sTemp2, 1, InStr(sTemp2, ";" & Chr(0)) - 1)
            sTemp2 = Mid$(sTemp2, InStr(sTemp2, ";" & Chr(0)) + 2)
            vCampo(UBound(vCampo)) = Trim(Mid$(sTemp, 1, InStr(sTemp, "=") - 1))
            vValor(UBound(vCampo)) = Trim(Mid$(sTemp, InStr(sTemp, "=") + 1))
        Loop
        ' Caso não tenha Chr(0) no último, pega último para dentro do array
        If Trim(sTemp2) <> "" Then
            ReDim Preserve vCampo(UBound(vCampo) + 1)
            ReDim Preserve vValor(UBound(vValor) + 1)
            vCampo(UBound(vCampo)) = Mid$(sTemp2, 1, InStr(sTemp2, "=") - 1)
            vValor(UBound(vCampo)) = Mid$(sTemp2, InStr(sTemp2, "=") + 1)
        End If
        
        sTemp = ""
        
        If vUpdate = 0 Then
            sTemp = "( "
            For i = 1 To UBound(vCampo)
                sTemp = sTemp & vCampo(i) & ", "
            Next i
            sTemp = Mid$(sTemp, 1, Len(sTemp) - 2) & " ) VALUES ( "
            For i = 1 To UBound(vCampo)
                sTemp = sTemp & vValor(i) & ", "
            Next i
            sTemp = Mid$(sTemp, 1, Len(sTemp) - 2) & " ) "
            
        Else
            For i = 1 To UBound(vCampo)
                sTemp = sTemp & vCampo(i) & " = " & vValor(i) & " ,"
            Next i
            sTemp = Mid$(sTemp, 1, Len(sTemp) - 2) & ""
        End If
        gFunInsertUpdate = sTemp
    End Function

    Public Function gFunTrataAspa(ByVal vPalavra As String) As String
        '-----------------------------------------------------------------------------------
        'Descrição: troca aspas simples por duplas para não entrar em conflito com o SQL
        '  Chamada: vPalavra = gFunTrataAspa(vPalavra)
        '      obs: abertura de banco
        'Parâmetro:
        '   Entrada: palavra com ' para substituir
        '  Retorno: palavra com '' para o sql 
        '       Erro: 
        '  Versão: 1.00
        '-----------------------------------------------------------------------------------
        Dim vTemp As String, i As Integer
        
        vTemp = vPalavra
        i = 1
        Do While InStr(i, vTemp, "'") > 0
            i = InStr(i, vTemp, "'")
            vTemp = Mid$(vTemp, 1, i) & "'" & Mid$(vTemp, i + 1)
            i = i + 2
        Loop
        gFunTrataAspa = vTemp
    End Function

    Public Function gFunTiraDelimitado(ByVal vPalavra As String) As String
        '-----------------------------------------------------------------------------------
        'Descrição: retira os ; que estão junto ao campo memo
        '  Chamada: vPalavra = gFunTiraDelimitado(vPalavra)
        '      obs: Retira todos ; da palavra, deve ser utilizado com campo memo,
        'para não confundir com o delimitador do gBuffer
        'Parâmetro:
        '   Entrada: palavra com ; para substituir
        '  Retorno: palavra sem ; 
        '       Erro: 
        '  Versão: 1.00
        '-----------------------------------------------------------------------------------
        Dim vTemp As String, i As Integer
        
        vTemp = vPalavra

        i = 1
        Do While InStr(vTemp, ";") > 0
            i = InStr(vTemp, ";")
            vTemp = Mid$(vTemp, 1, i - 1) & Mid$(vTemp, i + 1)
            i = i + 2
        Loop
        
        Do While InStr(vTemp, vbCr) > 0
            i = InStr(vTemp, vbCr)
            vTemp = Mid$(vTemp, 1, i - 1) & " " & Mid$(vTemp, i + 1)
            i = i + 2
        Loop

        Do While InStr(vTemp, vbLf) > 0
            i = InStr(vTemp, vbLf)
            vTemp = Mid$(vTemp, 1, i - 1) & " " & Mid$(vTemp, i + 1)
            i = i + 2
        Loop

        Do While InStr(vTemp, Chr(34)) > 0
            i = InStr(vTemp, Chr(34))
            vTemp = Mid$(vTemp, 1, i - 1) & " " & Mid$(vTemp, i + 1)
            i = i + 2
        Loop

        gFunTiraDelimitado = vTemp
    End Function

    Public Function gFunGetPathNameURL(ByVal vFile As String) As String
        '-----------------------------------------------------------------------------------
        'Descrição: pega o path
        '  Chamada: gFunGetPathNameURL("caminho/nome/weq.aspx")
        '      obs: aspas
        'Parâmetro:
        '   Entrada: Caminho e Arquivo
        '  Retorno: Caminho
        '       Erro: retorna False
        '  Versão: 1.00
        '-----------------------------------------------------------------------------------
        Dim i As Long

        vFile = Trim(vFile)
        If InStr(vFile, "/") > 0 Or InStr(vFile, ":") > 0 Then
            For i = Len(vFile) To 1 Step -1
                If Mid$(vFile, i, 1) = "/" Or Mid$(vFile, i, 1) = ":" Then
                    gFunGetPathNameURL = Mid$(vFile, 1, i - 1)
                    Exit Function
                End If
            Next i
            gFunGetPathNameURL = ""
        Else
            gFunGetPathNameURL = ""
        End If
    End Function

    Public Function gFunPegaData(ByVal vData As String) As String
        '-----------------------------------------------------------------------------------
        'Descrição: pega a string e converte para data padrão SQL Server
        '  Chamada: gFunPegaData(vData) 
        '      obs: utilizada no softhouse
        'Parâmetro:
        '   Entrada: String da data
        '  Retorno: Data para SQL Server
        '       Erro: retorna False
        '  Versão: 1.00
        '-----------------------------------------------------------------------------------
        Dim vDia As String, vMes As String, vAno As String
        Dim vTemp As String
        Dim i As Integer
        
        vTemp = vData
        
        If InStr(vTemp, "/") = 0 Then
            gFunPegaData = ""
            Exit Function
        End If
        
        i = InStr(vTemp, "/")
        vDia = Mid$(vTemp, 1, i - 1)  ' PEGA DIA
        If Not IsNumeric(vDia) Then
            gFunPegaData = ""
            Exit Function
        End If
        
        vDia = Format$(Val(vDia), "00")
        vTemp = Mid$(vTemp, i + 1)
        If InStr(vTemp, "/") = 0 Then
            gFunPegaData = ""
            Exit Function
        End If
        
        i = InStr(vTemp, "/")
        vMes = Mid$(vTemp, 1, i - 1)  ' PEGA mES
        If Not IsNumeric(vMes) Then
            gFunPegaData = ""
        Else
            vMes = Format$(Val(vMes), "00")
            vTemp = Mid$(vTemp, i + 1)
            vAno = vTemp
            If Not IsNumeric(vAno) Then
                gFunPegaData = ""
            Else
                If Val(vAno) <= 99 Then
                    If Val(vAno) > 60 Then
                        vAno = "19" & Format$(Val(vAno), "00")
                    Else
                        vAno = "20" & Format$(Val(vAno), "00")
                    End If
                Else
                    If Len(Trim(vAno)) < 4 Then
                        gFunPegaData = ""
                        Exit Function
                    End If
                End If
                vAno = Format$(Val(vAno), "0000") ' garante ano com 4 digitos
                If IsDate(vAno & "-" & vMes & "-" & vDia) = True Then
                    gFunPegaData = vAno & "-" & vMes & "-" & vDia
                Else
                    gFunPegaData = ""
                End If
            End If
        End If
    End Function

    Public Function gFunCheckCGC(ByVal fn_cgc As String) As Boolean
        '-----------------------------------------------------------------------------------
        'Descrição: valida CNPJ
        '  Chamada: if gFunCheckCGC(vCNPJ) = true then 
        'Parâmetro:
        '   Entrada: cnpj
        '  Retorno: true ou false
        '  Versão: 1.00
        '  Esta funcao determina se um numero de entrada de CGC, sem simbolos, é válido
        '-----------------------------------------------------------------------------------

        Dim numeros_cgc(12) As Integer ' array to hold individual numbers
        Dim x, soma As Integer
        Dim digito, resto As Integer
        Dim strng_1 As String = ""
        Dim verificado As Integer = -1
        
        If ((Len(Trim(fn_cgc)) <> "12") And (Len(Trim(fn_cgc)) <> "14")) Then
            gFunCheckCGC = False
            Exit Function
        End If
        ' Carrega um array com os números do CGC
        ' Put Individual CGC numbers into an array
        If Not IsNumeric(fn_cgc) Then
            verificado = 0
        Else
            For x = 1 To 12
                numeros_cgc(x) = Val(Mid(fn_cgc, x, 1))
            Next x
        
            '*******************************************
            ' Calculo do primeiro dígito de verificação
            '*******************************************
            soma = 5 * numeros_cgc(1) + 4 * numeros_cgc(2) + 3 * numeros_cgc(3) + 2 * numeros_cgc(4) + _
                   9 * numeros_cgc(5) + 8 * numeros_cgc(6) + 7 * numeros_cgc(7) + 6 * numeros_cgc(8) + _
                   5 * numeros_cgc(9) + 4 * numeros_cgc(10) + 3 * numeros_cgc(11) + 2 * numeros_cgc(12)
            
            ' digito verificador 1
            digito = Int(soma / 11)   ' Função Int da VBasic
            
            resto = soma - (digito * 11)
            If (resto = 0 Or resto = 1) Then
                strng_1 = "0"
            Else
                strng_1 = Trim(Str(11 - resto))
            End If

            '*******************************************
            ' Calculo do segundo dígito de verificação
            '*******************************************
            soma = 6 * numeros_cgc(1) + 5 * numeros_cgc(2) + 4 * numeros_cgc(3) + 3 * numeros_cgc(4) + _
                   2 * numeros_cgc(5) + 9 * numeros_cgc(6) + 8 * numeros_cgc(7) + 7 * numeros_cgc(8) + _
                   6 * numeros_cgc(9) + 5 * numeros_cgc(10) + 4 * numeros_cgc(11) + 3 * numeros_cgc(12) + _
                   (2 * Val(strng_1))

            digito = Int(soma / 11)
            resto = soma - (digito * 11)
            If (resto = 0 Or resto = 1) Then
                strng_1 = strng_1 & "0"
            Else
                strng_1 = strng_1 & Trim(Str(11 - resto))
            End If
        End If
        If strng_1 = Right(fn_cgc, 2) Then
            gFunCheckCGC = True
        Else
            gFunCheckCGC = False
        End If
    End Function

    Public Function gFunCheckCPF(ByVal st_cpf As String) As Boolean
        '-----------------------------------------------------------------------------------
        'Descrição: valida CPF
        '  Chamada: if gFunCheckCPF(vCPF) = true then
        'Parâmetro:
        '   Entrada: cpf
        '  Retorno: true ou false
        '  Versão: 1.00
        '-----------------------------------------------------------------------------------
        Dim codigo As Integer = 1

        
        If Mid(st_cpf, 1, 1) = Mid(st_cpf, 2, 1) And _
         Mid(st_cpf, 2, 1) = Mid(st_cpf, 3, 1) And _
         Mid(st_cpf, 3, 1) = Mid(st_cpf, 4, 1) And _
         Mid(st_cpf, 4, 1) = Mid(st_cpf, 5, 1) And _
         Mid(st_cpf, 5, 1) = Mid(st_cpf, 6, 1) And _
         Mid(st_cpf, 6, 1) = Mid(st_cpf, 7, 1) And _
         Mid(st_cpf, 7, 1) = Mid(st_cpf, 8, 1) And _
         Mid(st_cpf, 8, 1) = Mid(st_cpf, 9, 1) And _
         Mid(st_cpf, 9, 1) = Mid(st_cpf, 10, 1) And _
         Mid(st_cpf, 10, 1) = Mid(st_cpf, 11, 1) Then
            'cpf errado
            gFunCheckCPF = False
        Else
            'um teste, varrendo os numeros
            Dim soma As Integer = 0
            Dim coeficiente As Integer = 11 'PesoDoPrimeiroDigito
            Dim resto As Integer
            Dim prod As Integer
            Dim dg1 As Integer
            Dim dg2 As Integer
            
            ' loop para calcular o produto
            For codigo = 1 To Len(st_cpf) - 2
                soma = (CDbl(Mid(st_cpf, codigo, 1)) * (coeficiente - codigo)) + soma
            Next
            
            prod = Int(soma \ 11) * 11
            resto = soma - prod
                                   
            If resto = 0 Or resto = 1 Then
                dg1 = 0
            Else
                dg1 = 11 - resto
            End If
                        
            soma = 0
            prod = 0
            resto = 0
            coeficiente = 12 'peso do segundo digito
            
            'segundo digito
            For codigo = 1 To Len(st_cpf) - 2
                soma = (CDbl(Mid(st_cpf, codigo, 1)) * (coeficiente - codigo)) + soma
            Next
            soma = soma + CDbl(Mid(st_cpf, 10, 1)) * 2
            prod = Int(soma \ 11) * 11
            resto = soma - prod
        
            If resto = 0 Or resto = 1 Then
                dg2 = 0
            Else
                dg2 = 11 - resto
            End If
        
            If CDbl(Mid(st_cpf, 10, 1)) = dg1 Then
                gFunCheckCPF = True
            Else
                gFunCheckCPF = False
            End If
            If CDbl(Mid(st_cpf, 10, 1)) = dg1 And CDbl(Mid(st_cpf, 11, 1)) = dg2 Then
                gFunCheckCPF = True
            Else
                gFunCheckCPF = False
            End If
        End If
    End Function

    Public Function gFunFormataCGCCPF(ByVal st_cgc As String) As String
        '-----------------------------------------------------------------------------------
        'Descrição: formata cpf e cgc
        '  Chamada: st_cgc = gFunFormataCGCCPF(st_cgc)
        'Parâmetro:
        '   Entrada: string com numeros
        '  Retorno: string formatada
        '  Versão: 1.00
        '-----------------------------------------------------------------------------------

        Dim str_format As String
        Dim cont, cont_sub As Long
        Dim st_result As String = ""
        'formata
        If Trim(st_cgc) = "" Then
            gFunFormataCGCCPF = ""
            Exit Function
        End If
        
        If Len(st_cgc) < 14 Then
            str_format = "###.###.###-##"
        Else
            str_format = "##.###.###/####-##"
        End If

        cont_sub = Len(st_cgc)
        ' verifica o ultimo numero
        For cont = Len(str_format) To 1 Step -1
            If Mid(str_format, cont, 1) = "#" Then 'procura as marcações do formato
                st_result = Mid(st_cgc, cont_sub, 1) + st_result
                cont_sub = cont_sub - 1
                If cont_sub <= 0 Then Exit For
            Else
                st_result = Mid(str_format, cont, 1) + st_result
            End If
        Next
        gFunFormataCGCCPF = st_result
    End Function
  
    Public Function gFunSeekComboByValue(ByVal vCombo As Web.UI.WebControls.DropDownList, ByVal vValor As Object) As Object
        '-----------------------------------------------------------------------------------
        'Descrição: procura o indice de um combo
        '  Chamada: if gFunSeekComboByValue(Combo, "coll") = 23 then
        '      obs: 
        'Parâmetro:
        '   Entrada: combo e palavra
        '  Retorno: indice ou -1
        '  Versão: 1.00
        '-----------------------------------------------------------------------------------
        Dim i As Integer
        
        For i = 0 To vCombo.Items.Count - 1
            If vCombo.Items(i).Value = vValor Then
                gFunSeekComboByValue = i
                Exit Function
            End If
        Next
        gFunSeekComboByValue = -1
    End Function
   
    Public Function gFunPegaParametroSQL(ByVal vDbSys As SqlConnection, ByVal vPalavra As String, ByVal vDefault As String) As String
        '-----------------------------------------------------------------------------------
        'Descrição: retorna um valor de acordo com o parâmetro (integrado com o PostMask)
        '  Chamada: vCode = gFunPegaParametroSQL(DbSys, "XS001", "")
        '      obs: Caso o parâmetro não existe, grava com o valor default
        ' na tabela de parâmetros
        'Parâmetro:
        '   Entrada: vDbSys - Variável de banco aberto
        '            vPalavra - palavra chave,
        '           vDefault - valor default, assim ele é criado
        '  Retorno: valor do parâmetro
        '  Versão: 1.00
        '-----------------------------------------------------------------------------------
        Dim Query As SqlDataReader = Nothing
        Dim Str_SQL As String
        
        Str_SQL = ""
        Str_SQL = Str_SQL & "SELECT "
        Str_SQL = Str_SQL & "   Valor "
        Str_SQL = Str_SQL & "FROM "
        Str_SQL = Str_SQL & "   SysParametro "
        Str_SQL = Str_SQL & "WHERE "
        Str_SQL = Str_SQL & "   Parametro = '" & gFunTrataAspa(vPalavra) & "' "

        If gSubOpenDynaset(vDbSys, Str_SQL, Query) Then
            If Query.Read = False Then
                Query.Close()
                Str_SQL = "INSERT INTO SysParametro VALUES ('" & gFunTrataAspa(Trim(vPalavra)) & "','" & gFunTrataAspa(Trim(vDefault)) & "','')"
                gSubExecutaSQL(vDbSys, Str_SQL)
                gFunPegaParametroSQL = vDefault
            Else
                gFunPegaParametroSQL = gFunMostra(Query, "Valor", "")
                Query.Close()
            End If
        Else
            gFunPegaParametroSQL = vDefault
        End If
    End Function
        
    Public Function gFunVal(ByVal vTemp As String) As Decimal
        '-----------------------------------------------------------------------------------
        'Descrição: trata val para decimal
        '  Chamada: 
        'Parâmetro:
        '   Entrada: 
        '  Retorno: 
        '       Erro: retorna False
        '  Versão: 1.00
        '-----------------------------------------------------------------------------------
        Dim i As Integer
        Dim ptrovou As Boolean
        Dim sTemp As String
        Dim vSinal As String
        
        sTemp = ""
        vSinal = ""
        
        If Mid$(Trim(vTemp), 1, 1) = "-" Then
            'número negativo
            vSinal = "-"
            vTemp = Mid$(Trim(vTemp), 2)
        End If
        
        For i = Len(vTemp) To 1 Step -1
            If Asc(Mid$(vTemp, i, 1)) > 57 Or Asc(Mid$(vTemp, i, 1)) < 48 Then
                If Not ptrovou Then
                    ptrovou = True
                    sTemp = "." & sTemp
                End If
            Else
                sTemp = Mid$(vTemp, i, 1) & sTemp
            End If
        Next i
        gFunVal = IIf(vSinal = "-", Val(sTemp) * -1, Val(sTemp))
    End Function

    Public Function gFunSendMail(ByVal vSubject As String, _
                                   ByVal vtexto As String, _
                                   ByVal vTo As String) As Boolean
        '--------------------------------------------------------------------------------------
        'Descrição: Envia Email para uma pessoa
        'Versão : 1.00
        '-------------------------------------------------------------------------------------
        Dim objMail As New System.Net.Mail.MailMessage
        Dim vUserMail As String = "noreply@mail.example"
               
        With objMail
            .BodyEncoding = System.Text.Encoding.GetEncoding("ISO-8859-1")
            .SubjectEncoding = System.Text.Encoding.GetEncoding("ISO-8859-1")
            .IsBodyHtml = True
            .Body = vtexto
            .To.Add(vTo)
            .From = New System.Net.Mail.MailAddress(vUserMail)
            .Subject = vSubject
        End With
        
        Dim smtpMail As New SmtpClient
        
        Try
            smtpMail.Send(objMail)
            gFunSendMail = True
        Catch ex As Exception
            gFunSendMail = False
        Finally
            objMail.Dispose()
        End Try
    End Function

    Public Function gFunSubGravaLog(ByVal vUserID As String, _
                                   ByVal vMachineName As String, _
                                   ByVal vCodTab As String, _
                                   ByVal vCodOpr As String, _
                                   ByVal vDescricao As String, _
                                   ByVal vCodDoc As String, _
                                   ByVal vSeqReg As Long) As String
        '-----------------------------------------------------------------------------------
        'Descrição: Grava Log Operação no SQL
        '      obs: Trata parametros maiores do que os existentes no bando de dados
        '-----------------------------------------------------------------------------------
        Const cTamTabela As Integer = 50
        Const cTamOpera As Integer = 5
        Const cTamDocume As Integer = 20
        Const ctamDescricao As Integer = 1000

        
        If Len(vCodTab) > cTamTabela Then
            vCodTab = Mid$(vCodTab, 1, cTamTabela)
        End If
        If Len(vCodOpr) > cTamOpera Then
            vCodOpr = Mid$(vCodOpr, 1, cTamOpera)
        End If
        If Len(vCodDoc) > cTamDocume Then
            vCodDoc = Mid$(vCodDoc, 1, cTamDocume)
        End If
        If Len(vDescricao) > ctamDescricao Then
            vDescricao = Mid$(vDescricao, 1, ctamDescricao)
        End If
        
        Dim str_SQL As String
        str_SQL = ""
        str_SQL = str_SQL & "INSERT INTO LogOperacao "
        str_SQL = str_SQL & "   (Data, CodTab, CodOpr, IdeUsu, Descricao, CodDoc, SeqReg, MachineName) "
        str_SQL = str_SQL & "VALUES "
        str_SQL = str_SQL & "   ("
        str_SQL = str_SQL & "      GETDATE(), "
        str_SQL = str_SQL & "      '" & gFunTrataAspa(vCodTab) & "', "
        str_SQL = str_SQL & "      '" & gFunTrataAspa(vCodOpr) & "', "
        str_SQL = str_SQL & "      '" & gFunTrataAspa(vUserID) & "', "
        str_SQL = str_SQL & "      '" & gFunTrataAspa(vDescricao) & "', "
        str_SQL = str_SQL & "      '" & gFunTrataAspa(vCodDoc) & "', "
        str_SQL = str_SQL & "      " & Str$(vSeqReg) & ", "
        str_SQL = str_SQL & "      '" & gFunTrataAspa(vMachineName) & "' "
        str_SQL = str_SQL & "   )  "
        
        gFunSubGravaLog = str_SQL
    End Function
    
    Public Function gFunPegaHabilitacao(ByVal vDbSys As SqlConnection, ByVal vUserID As Int32, ByVal vAtiv As String) As Boolean
        '-----------------------------------------------------------------------------------
        'Descrição: verifica se um usuário possui uma certa habilitação (por funzionalidade)
        '  Chamada: if gFunPegaHabilitacao(DbSys, vUserID, "FIN007") = True then
        '      obs: 
        'Parâmetro:
        '   Entrada: vDbSys - Conexão com o banco de dados
        '             vUserID    - user ID 
        '             vatividade  - atividade procurada
        '  Retorno: true se tem, false se não
        '  Versão: 1.00
        '-----------------------------------------------------------------------------------

        Dim Query As SqlDataReader = Nothing
        Dim Str_SQL As String
        
        If vUserID = 0 Then
            gFunPegaHabilitacao = True
            Exit Function
        End If
        
        Str_SQL = ""
        Str_SQL = Str_SQL & "SELECT "
        Str_SQL = Str_SQL & "   * "
        Str_SQL = Str_SQL & "FROM "
        Str_SQL = Str_SQL & "   SegAtividade, "
        Str_SQL = Str_SQL & "   SegHabilitacao "
        Str_SQL = Str_SQL & "WHERE "
        Str_SQL = Str_SQL & "   SegAtividade.SeqReg = SegHabilitacao.SeqSer AND "
        Str_SQL = Str_SQL & "   SegAtividade.CodAtv = '" & gFunTrataAspa(vAtiv) & "' AND "
        Str_SQL = Str_SQL & "   SegHabilitacao.SeqUsu = " & Trim$(vUserID) & "  "

        If gSubOpenDynaset(vDbSys, Str_SQL, Query) Then
            If Query.Read = False Then
                gFunPegaHabilitacao = False
            Else
                gFunPegaHabilitacao = True
            End If
            Query.Close()
        Else
            gFunPegaHabilitacao = False
        End If
        
    End Function
  
    Public Function SEG_PegaHabSalao(ByVal vDbSys As SqlConnection, ByVal vCodFun As String, ByVal vAtiv As String) As Boolean
        Dim Query As SqlDataReader = Nothing
        Dim Str_SQL As String

        If vCodFun = "" Then
            SEG_PegaHabSalao = False
            Exit Function
        End If

        If vCodFun = "MAS" Then
            SEG_PegaHabSalao = True
            Exit Function
        End If

        Str_SQL = ""
        Str_SQL = Str_SQL & "SELECT "
        Str_SQL = Str_SQL & "   * "
        Str_SQL = Str_SQL & "FROM "
        Str_SQL = Str_SQL & "   SegAtivCab, "
        Str_SQL = Str_SQL & "   SegHabilCab "
        Str_SQL = Str_SQL & "WHERE "
        Str_SQL = Str_SQL & "   SegAtivCab.SeqReg  = SegHabilCab.SeqSer AND "
        Str_SQL = Str_SQL & "   SegHabilCab.CodUsu = '" & gFunTrataAspa(Trim$(vCodFun)) & "' AND "
        Str_SQL = Str_SQL & "   SegHabilCab.Salao  = '" & gFunTrataAspa(Trim$(gSalaoCorr)) & "' AND "
        Str_SQL = Str_SQL & "   SegAtivCab.CodAtv = '" & gFunTrataAspa(vAtiv) & "' "

        If gSubOpenDynaset(vDbSys, Str_SQL, Query) = True Then
            If Query.Read = False Then
                SEG_PegaHabSalao = False
            Else
                SEG_PegaHabSalao = True
            End If
            Query.Close()
        Else
            SEG_PegaHabSalao = False
        End If

    End Function

    Public Function gFunSQLCriaCampo(ByVal vTabela As String, ByVal vCampo As String, ByVal vTipo As String) As String
        '------------------------------------------------------------------------------------------
        'Descrição: cria um campo normal no SQL Server
        '      obs: 
        'Parâmetro:
        '   Entrada: Nome da tabela, campo e tipo do campo
        '  Retorno: texto com SQL
        '       Erro: retorna False
        '  Versão: 1.00
        '------------------------------------------------------------------------------------------
        Dim sTemp As String
        
        sTemp = ""
        sTemp = sTemp & "IF EXISTS( SELECT "
        sTemp = sTemp & "               SysObjects.Name "
        sTemp = sTemp & "            FROM "
        sTemp = sTemp & "               SysObjects "
        sTemp = sTemp & "            WHERE "
        sTemp = sTemp & "               SysObjects.Name = '" & Trim(vTabela) & "' ) "
        sTemp = sTemp & "   IF NOT EXISTS( SELECT "
        sTemp = sTemp & "                     SysObjects.Name "
        sTemp = sTemp & "                  FROM "
        sTemp = sTemp & "                     SysColumns "
        sTemp = sTemp & "                     LEFT JOIN SysObjects "
        sTemp = sTemp & "                        ON SysColumns.id = SysObjects.id "
        sTemp = sTemp & "                  WHERE "
        sTemp = sTemp & "                     SysObjects.Name = '" & Trim(vTabela) & "' AND "
        sTemp = sTemp & "                     SysColumns.Name = '" & Trim(vCampo) & "'  ) "
        sTemp = sTemp & "       ALTER TABLE " & Trim(vTabela) & " "
        sTemp = sTemp & "          ADD " & Trim(vCampo) & " " & Trim(vTipo) & " "
        sTemp = sTemp & " "
                     
        gFunSQLCriaCampo = sTemp
    End Function
  
    Public Function gFunSQLCriaIndex(ByVal vTabela As String, ByVal vIndex As String, ByVal vCampos As String) As String
        '------------------------------------------------------------------------------------------
        'Descrição: cria um índice no SQL Server
        '      obs:
        'Parâmetro:
        '   Entrada: tabela, index, campos
        '  Retorno: texto de SQL
        '       Erro: retorna False
        '  Versão: 1.00#
        '------------------------------------------------------------------------------------------
        Dim sTemp As String
        
        sTemp = ""
        sTemp = sTemp & "IF EXISTS( SELECT "
        sTemp = sTemp & "               SysObjects.Name "
        sTemp = sTemp & "            FROM "
        sTemp = sTemp & "               SysObjects "
        sTemp = sTemp & "            WHERE "
        sTemp = sTemp & "               SysObjects.Name = '" & Trim(vTabela) & "' ) "
        sTemp = sTemp & "   IF NOT EXISTS( SELECT "
        sTemp = sTemp & "                     SysObjects.Name "
        sTemp = sTemp & "                  FROM "
        sTemp = sTemp & "                     SysIndexes "
        sTemp = sTemp & "                     LEFT JOIN SysObjects "
        sTemp = sTemp & "                        ON SysIndexes.id = SysObjects.id "
        sTemp = sTemp & "                  WHERE "
        sTemp = sTemp & "                     SysObjects.Name = '" & Trim(vTabela) & "' AND "
        sTemp = sTemp & "                     SysIndexes.Name = '" & Trim(vIndex) & "'  ) "
        sTemp = sTemp & "       CREATE INDEX " & vIndex & " ON " & Trim(vTabela) & " "
        sTemp = sTemp & "          ( " & Trim(vCampos) & " ) "
        sTemp = sTemp & " "
                     
        gFunSQLCriaIndex = sTemp
    End Function
  
    Public Structure gStruFolga
        Public SeqReg As Int32
        Public CodAva As Int32
        Public HorIni As Int32
        Public HorFim As Int32
    End Structure
    
    Public Structure gStruAgenda
        Public SeqReg As Int32
        Public CodAva As Int32
        Public CodGer As Int32
        Public HraAge As Int32
        Public DurAge As Int32
        Public NomGer As String
        Public NomFer As String
        Public FlaFolga As Boolean
    End Structure

End Module
