Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Data.SqlClient

Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the &lt;atendimento&gt; fragment listing every professional (FlagProf 'P') of the
    ''' current salon, followed by &lt;pnlPagto_enable&gt;, and returns it for callers to append to
    ''' their own XML. With vNovo and no client it lists professionals only. With vNovo and a client
    ''' it attaches that client's appointments on Session("gDataSel") that have no comanda yet.
    ''' Otherwise it attaches the appointments already tied to comanda mCodElradex. It opens its own
    ''' connection, so it can run while a caller still holds one.
    ''' </summary>
    Public Function DPI_MostraTelaElradex_atend(ByVal mCodElradex As String, ByVal mCodCli As String, ByVal vNovo As Boolean) As String
        Dim dbc As New SqlClient.SqlConnection
        Dim sSQL As String
        Dim rdc As SqlClient.SqlDataReader
        Dim sXML As String = ""
        ' Starts at 1 and is changed only after the query runs, so when the database or the query
        ' fails the fragment still reports the payment panel as enabled.
        Dim iFLaLibera As Integer = 1
        ' Set to True when any row has an appointment whose FlaAberto is 0 or 1; it is read later
        ' to decide whether payment may be enabled.
        Dim bExisteHora As Boolean

        sXML = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), dbc) Then

            rdc = Nothing

            'DADOS DO ATENDENTE

            If vNovo Then
                ' With no client there is nothing to join, so the appointment columns are fixed
                ' constants. FlaAberto -1 and FlaMarca 0 give every row the same values the joined
                ' queries produce for a professional without an appointment.
                If mCodCli = "" Then
                    sSQL = ""
                    sSQL = sSQL & "SELECT "
                    sSQL = sSQL & "   A.CODIGO , "
                    sSQL = sSQL & "   B.NomCar, "
                    sSQL = sSQL & "   A.ABREV,  "
                    sSQL = sSQL & "   1 AS FlaHab, "
                    sSQL = sSQL & "   '' AS HORA, "
                    sSQL = sSQL & "   -1 AS FlaAberto, "
                    sSQL = sSQL & "   NULL AS SeqRegAge, "
                    sSQL = sSQL & "   0 AS FlaMarca, "
                    sSQL = sSQL & "   0 AS FlaSemPref, "
                    sSQL = sSQL & "   0 AS FlaEncaixe "
                    sSQL = sSQL & "FROM  "
                    sSQL = sSQL & "   HiCdFunc A "
                    sSQL = sSQL & "   LEFT JOIN HICDCARGO B "
                    sSQL = sSQL & "      ON B.SeqReg = A.SeqRegCar  "
                    sSQL = sSQL & "WHERE  "
                    sSQL = sSQL & "   A.FlagProf = 'P' AND "
                    sSQL = sSQL & "   A.SALAO = '" & gSalaoCorr & "' "
                    sSQL = sSQL & "ORDER BY   "
                    ' A missing CodOrd becomes 9999, so professionals without a cargo sort after
                    ' those with one; ties break on GRUPO, then CODIGO.
                    sSQL = sSQL & "   COALESCE(B.CodOrd, 9999),  "
                    sSQL = sSQL & "   A.GRUPO,   "
                    sSQL = sSQL & "   A.CODIGO  "
                Else
                    sSQL = ""
                    sSQL = sSQL & "SELECT "
                    sSQL = sSQL & "   A.CODIGO , "
                    sSQL = sSQL & "   B.NomCar, "
                    sSQL = sSQL & "   A.ABREV,  "
                    sSQL = sSQL & "   1 AS FlaHab, "
                    ' HORA is stored as four digits and shown as HH:MM, so '0930' becomes '09:30'.
                    ' Rows with no appointment, or whose appointment has FlaComanda 1, get an
                    ' empty time.
                    sSQL = sSQL & "   CASE "
                    sSQL = sSQL & "      WHEN D.SeqReg IS NULL THEN '' "
                    sSQL = sSQL & "      WHEN D.SeqReg IS NOT NULL AND COALESCE(D.FlaComanda,0) = 1 THEN '' "
                    sSQL = sSQL & "      ELSE substring(D.HORA,1,2)+':'+substring(D.HORA,3,2) "
                    sSQL = sSQL & "   END AS HORA, "
                    sSQL = sSQL & "   COALESCE(D.FlaAberto,-1) AS FlaAberto, "
                    sSQL = sSQL & "   D.SeqReg AS SeqRegAge, "
                    sSQL = sSQL & "   CASE WHEN D.SeqReg IS NOT NULL THEN 1 ELSE 0 END AS FlaMarca, "
                    sSQL = sSQL & "   D.FlaSemPref, "
                    sSQL = sSQL & "   D.FlaEncaixe "
                    sSQL = sSQL & "FROM  "
                    sSQL = sSQL & "   HiCdFunc A "
                    sSQL = sSQL & "   LEFT JOIN HICDCARGO B "
                    sSQL = sSQL & "      ON B.SeqReg = A.SeqRegCar  "
                    ' Only this client's appointments on the selected date that have no comanda
                    ' yet (CodElradex IS NULL) are joined. A professional whose appointment is
                    ' already billed therefore shows as unscheduled.
                    sSQL = sSQL & "   LEFT JOIN AgeCliente D "
                    sSQL = sSQL & "      ON D.SALAO   = A.SALAO AND "
                    sSQL = sSQL & "         D.CodProf = A.CODIGO AND "
                    sSQL = sSQL + "         D.Data   = '" + Session("gDataSel") + "'  AND "
                    sSQL = sSQL & "         D.CodCli = '" & gFunTrataAspa(mCodCli) & "' AND "
                    sSQL = sSQL & "         D.CodElradex IS NULL "
                    sSQL = sSQL & "WHERE  "
                    sSQL = sSQL & "   A.FlagProf = 'P' AND "
                    sSQL = sSQL & "   A.SALAO = '" & gSalaoCorr & "' "
                    sSQL = sSQL & "ORDER BY   "
                    ' Professionals with a matching appointment come first, then the rest by cargo
                    ' order, group and code.
                    sSQL = sSQL & "   CASE WHEN D.SeqReg IS NOT NULL THEN 0 ELSE 1 END, "
                    sSQL = sSQL & "   COALESCE(B.CodOrd, 9999),  "
                    sSQL = sSQL & "   A.GRUPO,   "
                    sSQL = sSQL & "   A.CODIGO  "
                End If
            Else
                sSQL = ""
                sSQL = sSQL & "SELECT "
                sSQL = sSQL & "   A.CODIGO , "
                sSQL = sSQL & "   B.NomCar, "
                sSQL = sSQL & "   A.ABREV, "
                ' FlaHab is 0 only when an appointment exists and its FlaComanda is 0 or null;
                ' FlaComanda 1 or no appointment gives 1.
                sSQL = sSQL & "   CASE "
                sSQL = sSQL & "      WHEN D.SeqReg IS NOT NULL AND COALESCE(D.FlaComanda, 0) = 0 THEN 0 "
                sSQL = sSQL & "      WHEN D.SeqReg IS NOT NULL AND COALESCE(D.FlaComanda, 0) = 1 THEN 1 "
                sSQL = sSQL & "      ELSE 1 "
                sSQL = sSQL & "   END AS FlaHab, "
                sSQL = sSQL & "   CASE "
                sSQL = sSQL & "      WHEN D.SeqReg IS NULL THEN '' "
                sSQL = sSQL & "      WHEN D.SeqReg IS NOT NULL AND COALESCE(D.FlaComanda,0) = 1 THEN '' "
                sSQL = sSQL & "      ELSE substring(D.HORA,1,2)+':'+substring(D.HORA,3,2) "
                sSQL = sSQL & "   END AS HORA, "
                sSQL = sSQL & "   COALESCE(D.FlaAberto,-1) AS FlaAberto, "
                sSQL = sSQL & "   D.SeqReg AS SeqRegAge, "
                sSQL = sSQL & "   CASE WHEN D.SeqReg IS NOT NULL THEN 1 ELSE 0 END AS FlaMarca, "
                sSQL = sSQL & "   D.FlaSemPref, "
                sSQL = sSQL & "   D.FlaEncaixe "
                sSQL = sSQL & "FROM  "
                sSQL = sSQL & "   HiCdFunc A "
                sSQL = sSQL & "   LEFT JOIN HICDCARGO B ON B.SeqReg = A.SeqRegCar  "
                ' The join here uses the comanda code alone, with no date or client filter, so
                ' every appointment attached to mCodElradex appears whatever its day.
                sSQL = sSQL & "   LEFT JOIN AgeCliente D "
                sSQL = sSQL & "      ON D.SALAO   = A.SALAO AND "
                sSQL = sSQL & "         D.CodProf = A.CODIGO AND "
                sSQL = sSQL & "         D.CodElradex = '" & gFunTrataAspa(mCodElradex) & "' "
                sSQL = sSQL & "WHERE  "
                sSQL = sSQL & "   A.FlagProf = 'P' AND "
                sSQL = sSQL & "   A.SALAO = '" & gSalaoCorr & "' "
                sSQL = sSQL & "ORDER BY   "
                sSQL = sSQL & "   CASE WHEN D.SeqReg IS NOT NULL THEN 0 ELSE 1 END, "
                sSQL = sSQL & "   COALESCE(B.CodOrd, 9999),  "
                sSQL = sSQL & "   A.GRUPO,   "
                sSQL = sSQL & "   A.CODIGO  "
            End If

            sXML = sXML & "<atendimento>"

            If gSubOpenDynaset(dbc, sSQL, rdc) Then
                Do While rdc.Read
                    sXML = sXML & "<item_prof>"

                    ' The row key is "S" plus the appointment number when an appointment is
                    ' joined, else "C" plus the professional code, so scheduled rows can be told
                    ' apart from plain ones. For example, appointment 57 gives "S57", and
                    ' professional 012 with no appointment gives "C012".
                    If gFunMostra(rdc, "SeqRegAge", 0) <> 0 Then
                        sXML = sXML & "<CODIGO>" & "S" & Trim(gFunMostra(rdc, "SeqRegAge", 0)) & "</CODIGO>"
                    Else
                        sXML = sXML + "<CODIGO>" + "C" + gFunMostra(rdc, "CODIGO", "") + "</CODIGO>"
                    End If

                    sXML = sXML & "<SeqRegAge>" & Trim(gFunMostra(rdc, "SeqRegAge", 0)) & "</SeqRegAge>"
                    sXML = sXML + "<CodProf>" + gFunMostra(rdc, "CODIGO", "") + "</CodProf>"

                    sXML = sXML & "<cargo>" & gFunRetHTML(gFunMostra(rdc, "NomCar", "")) & "</cargo>"
                    sXML = sXML & "<ABREV>" & gFunRetHTML(gFunAbrevNome(gFunMostra(rdc, "ABREV", ""))) & "</ABREV>"

                    sXML = sXML & "<SeqRegAge>" & Str(gFunMostra(rdc, "SeqRegAge", 0)) & "</SeqRegAge>"
                    sXML = sXML + "<Hora>" + gFunMostra(rdc, "Hora", "") + "</Hora>"
                    sXML = sXML & "<FlaAberto>" & Trim(gFunMostra(rdc, "FlaAberto", 0)) & "</FlaAberto>"
                    sXML = sXML & "<FlaMarca>" & Trim(gFunMostra(rdc, "FlaMarca", 0)) & "</FlaMarca>"

                    ' FlaSemPref and FlaEncaixe become "Sim" only when the column equals 1; any
                    ' other value gives an empty element.
                    sXML = sXML + "<FlaSemPref>" + IIf(gFunMostra(rdc, "FlaSemPref", 0) = 1, "Sim", "") + "</FlaSemPref>"
                    sXML = sXML + "<FlaEncaixe>" + IIf(gFunMostra(rdc, "FlaEncaixe", 0) = 1, "Sim", "") + "</FlaEncaixe>"

                    sXML = sXML & "<FlaHab>" & Trim(gFunMostra(rdc, "FlaHab", 0)) & "</FlaHab>"

                    sXML = sXML & "</item_prof>"


                    ' FlaAberto is -1 on rows without an appointment (from COALESCE or the
                    ' constant). Only real appointments with status 0 or 1 count as still open;
                    ' status 2 and above do not.
                    If gFunMostra(rdc, "FlaAberto", 0) < 2 And gFunMostra(rdc, "FlaAberto", 0) <> -1 Then
                        bExisteHora = True
                    End If

                Loop

                rdc.Close()

                ' When gStandAlone is 0, a new comanda never enables payment. An existing one
                ' enables it only when no appointment is still open and the user holds the CMDREC
                ' permission. In standalone mode the permission alone decides.
                If gStandAlone = 0 Then
                    If vNovo Then
                        iFLaLibera = 0
                    Else
                        If bExisteHora Then
                            iFLaLibera = 0
                        Else
                            If SEG_PegaHabSalao(dbc, Session("gsUserID"), "CMDREC") Then
                                iFLaLibera = 1
                            Else
                                iFLaLibera = 0
                            End If
                        End If
                    End If
                Else
                    If SEG_PegaHabSalao(dbc, Session("gsUserID"), "CMDREC") Then
                        iFLaLibera = 1
                    Else
                        iFLaLibera = 0
                    End If
                End If
            End If
            ' Written even after a failed query, so the element opened above is always closed once
            ' the connection was opened.
            sXML = sXML & "</atendimento>"

            dbc.Close()
        End If

        ' Written outside the database block, so callers receive this element even when the
        ' connection could not be opened.
        sXML = sXML & "<pnlPagto_enable>" & Trim(iFLaLibera) & "</pnlPagto_enable>"

        DPI_MostraTelaElradex_atend = sXML
    End Function

    ''' <summary>
    ''' Opens an existing appointment given by vCodAge. It finds the appointment's client and writes
    ''' &lt;Agenda&gt; with the client code, selected date and photo URL. It then adds the
    ''' &lt;Servicos&gt; button grid, the client data and the professional list, and posts the whole
    ''' XML once. An unknown appointment or a failed lookup posts an alert instead and returns
    ''' before anything else is sent.
    ''' </summary>
    Public Sub DPI_MostraTelaAge()
        Dim dbc As New SqlClient.SqlConnection
        Dim sSQL As String
        Dim sXML As String = ""
        Dim rdc As SqlClient.SqlDataReader
        Dim sCodAge As String

        sCodAge = Request.QueryString("vCodAge")

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), dbc) Then

            rdc = Nothing

            Dim mCodCli As String = ""

            'ESTAMOS ABRINDO UMA AGENDA EXISTENTE

            sSQL = ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   A.CodCli AS COD_CLI "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   AgeCliente A "
            sSQL = sSQL & "WHERE "
            ' Val turns an empty or non-numeric vCodAge into 0 and Str renders the number, so only
            ' a number reaches the WHERE clause. A number with no matching row leads to the
            ' "Comanda invalida" alert.
            sSQL = sSQL & "   SeqReg = " & Str(Val(sCodAge)) & " "

            If gSubOpenDynaset(dbc, sSQL, rdc) Then
                If rdc.Read Then
                    mCodCli = gFunMostra(rdc, "COD_CLI", "")

                    'MONTAGEM DAS INFORMAÇÕES DO EVENTO.

                    sXML = sXML & "<Agenda>"
                    sXML = sXML & "<mCodCli>" & HttpUtility.HtmlEncode(gFunMostra(rdc, "COD_CLI", "")) & "</mCodCli>"
                    sXML = sXML + "<mDtaElradex>" + Session("gDataSel") + "</mDtaElradex>"

                    Dim mArquivoFoto1 As String

                    ' The photo is looked for on disk as <code>.PNG, under the client photo folder
                    ' plus the subfolder gFunSubDirExt gives for the numeric client code. If Dir
                    ' finds the file, the XML carries the frmGrap.aspx URL keyed by "C" plus the
                    ' client code; otherwise it carries a blank image.
                    mArquivoFoto1 = gFunSubDirExt(gPathFoto & "_foto" & "\" & "CLI" & "\", Val(mCodCli), False) & "\" & Trim(mCodCli) & ".PNG"

                    If Dir(mArquivoFoto1) <> "" Then
                        mArquivoFoto1 = "../_imgfoto/frmGrap.aspx?ID_FOTO=" & "C" & mCodCli & ""
                        sXML = sXML & "<FileFoto>" & HttpUtility.HtmlEncode(mArquivoFoto1) & "</FileFoto>"
                    Else
                        sXML = sXML & "<FileFoto>" & HttpUtility.HtmlEncode(("../img/FotoBranco.png")) & "</FileFoto>"
                    End If

                    sXML = sXML & "</Agenda>"
                Else
                    ' The reader and connection are closed before the alert because Exit Sub skips
                    ' the closes further down.
                    rdc.Close()
                    POST_SubMostraAlerta("Comanda invalida", "")
                    dbc.Close()
                    Exit Sub
                End If

                rdc.Close()

                'MONTAGEM DOS SERVIÇOS

                sSQL = ""
                sSQL = sSQL & "SELECT    "
                sSQL = sSQL & "   TabGrpElradex.CodGrp, "
                sSQL = sSQL & "   TabGrpElradex.CodPrd, "
                sSQL = sSQL & "   TabGrpElradex.DesGrp, "
                sSQL = sSQL & "   CASE "
                ' Flapacote is 1 when at least one service of the group has Flapacote 1; it
                ' decides below whether the group button is locked.
                sSQL = sSQL & "      WHEN EXISTS (SELECT * FROM HICADSRV Y WHERE Y.CODGRP = TabGrpElradex.CodGrp AND COALESCE(Y.Flapacote,0) = 1) THEN 1 "
                sSQL = sSQL & "      ELSE 0 "
                sSQL = sSQL & "   END AS Flapacote "
                sSQL = sSQL & "FROM      "
                sSQL = sSQL & "   TabGrpElradex "
                sSQL = sSQL & "ORDER BY "
                sSQL = sSQL & "   TabGrpElradex.CodSeq"

                sXML = sXML & "<Servicos>"

                Dim i, iX As Integer

                If gSubOpenDynaset(dbc, sSQL, rdc) Then
                    iX = 0
                    i = 0
                    Do While rdc.Read
                        ' Buttons are named in rows of five: i runs 0 to 4, then wraps to 0 while
                        ' the row number iX grows. So the sixth group gets SERV_01_00 and the
                        ' seventh gets SERV_01_01.
                        If i = 5 Then
                            i = 0
                            iX = iX + 1
                        End If

                        sXML = sXML & "<item_serv>"
                        sXML = sXML & "<name>" & "SERV_" & Format(iX, "00") & "_" & Format(i, "00") & "</name>"
                        sXML = sXML & "<id>" & "SER" & Trim(gFunMostra(rdc, "CodGrp", "")) & "</id>"
                        sXML = sXML & "<CodGrp>" & HttpUtility.HtmlEncode(gFunMostra(rdc, "CodGrp", "")) & "</CodGrp>"
                        ' The description is abbreviated and cut to 15 characters to fit the
                        ' button, and HtmlEncode keeps characters such as & from breaking the XML.
                        sXML = sXML & "<DesGrp>" & HttpUtility.HtmlEncode(Mid(gFunAbrevNome(gFunMostra(rdc, "DesGrp", "")), 1, 15)) & "</DesGrp>"
                        ' In standalone mode no group is locked; otherwise only groups that
                        ' contain a package service stay unlocked.
                        If gStandAlone <> 0 Then
                            sXML = sXML & "<FlaLock>0</FlaLock>"
                        Else
                            If gFunMostra(rdc, "Flapacote", 0) = 0 Then
                                sXML = sXML & "<FlaLock>1</FlaLock>"
                            Else
                                sXML = sXML & "<FlaLock>0</FlaLock>"
                            End If
                        End If
                        sXML = sXML & "</item_serv>"
                        i = i + 1
                    Loop
                    rdc.Close()
                End If

                sXML = sXML & "</Servicos>"

                Dim mXml As String


                ' With a client, the client block follows, then the professional list in
                ' new-comanda mode, which carries its own pnlPagto_enable. Without a client, only
                ' the payment flag is written, from the CMDREC permission alone.
                If mCodCli <> "" Then
                    mXml = ""
                    CLI_MostraTela(True, mCodCli, mXml)
                    If mXml <> "" Then
                        sXML = sXML & mXml
                    End If
                    sXML = sXML & DPI_MostraTelaElradex_atend("", mCodCli, True)
                Else
                    If SEG_PegaHabSalao(dbc, Session("gsUserID"), "CMDREC") Then
                        sXML = sXML & "<pnlPagto_enable>1</pnlPagto_enable>"
                    Else
                        sXML = sXML & "<pnlPagto_enable>0</pnlPagto_enable>"
                    End If
                End If
            Else
                POST_SubMostraAlerta("Comanda invalida", "")
                ' Reached when the first query itself fails, and handled like a missing
                ' appointment.
                dbc.Close()
                Exit Sub
            End If

            POST_XML(sXML)
            dbc.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

    ''' <summary>
    ''' Resets the screen to a blank comanda. It sends the service grid, a payment flag, the client
    ''' block when txtCod is set, and the professional list for a new comanda with that client (or
    ''' with none), all in one XML post.
    ''' </summary>
    Public Sub DPI_LimpaTelaElradex()
        Dim dbc As New SqlClient.SqlConnection
        Dim sSQL As String
        Dim sXML As String = ""
        Dim rdc As SqlClient.SqlDataReader
        Dim mCodCli As String
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), dbc) Then
            rdc = Nothing

            mCodCli = Request.QueryString("txtCod")


            sSQL = ""
            sSQL = sSQL & "SELECT    "
            sSQL = sSQL & "   TabGrpElradex.CodGrp, "
            sSQL = sSQL & "   TabGrpElradex.CodPrd, "
            sSQL = sSQL & "   TabGrpElradex.DesGrp, "
            sSQL = sSQL & "   CASE "
            sSQL = sSQL & "      WHEN EXISTS (SELECT * FROM HICADSRV Y WHERE Y.CODGRP = TabGrpElradex.CodGrp AND COALESCE(Y.Flapacote,0) = 1) THEN 1 "
            sSQL = sSQL & "      ELSE 0 "
            sSQL = sSQL & "   END AS Flapacote "
            sSQL = sSQL & "FROM      "
            sSQL = sSQL & "   TabGrpElradex "
            sSQL = sSQL & "ORDER BY "
            sSQL = sSQL & "   TabGrpElradex.CodSeq"

            sXML = sXML & "<Servicos>"

            Dim i, iX As Integer

            If gSubOpenDynaset(dbc, sSQL, rdc) Then
                iX = 0
                i = 0
                Do While rdc.Read
                    If i = 5 Then
                        i = 0
                        iX = iX + 1
                    End If

                    sXML = sXML & "<item_serv>"
                    sXML = sXML & "<name>" & "SERV_" & Format(iX, "00") & "_" & Format(i, "00") & "</name>"
                    sXML = sXML & "<id>" & "SER" & Trim(gFunMostra(rdc, "CodGrp", "")) & "</id>"
                    sXML = sXML & "<CodGrp>" & HttpUtility.HtmlEncode(gFunMostra(rdc, "CodGrp", "")) & "</CodGrp>"
                    sXML = sXML & "<DesGrp>" & HttpUtility.HtmlEncode(Mid(gFunAbrevNome(gFunMostra(rdc, "DesGrp", "")), 1, 15)) & "</DesGrp>"
                    If gStandAlone <> 0 Then
                        sXML = sXML & "<FlaLock>0</FlaLock>"
                    Else
                        If gFunMostra(rdc, "Flapacote", 0) = 0 Then
                            sXML = sXML & "<FlaLock>1</FlaLock>"
                        Else
                            sXML = sXML & "<FlaLock>0</FlaLock>"
                        End If
                    End If
                    sXML = sXML & "</item_serv>"
                    i = i + 1
                Loop
                rdc.Close()
            End If

            sXML = sXML & "</Servicos>"

            ' Here payment is enabled only in standalone mode with the CMDREC permission; the
            ' fragment from DPI_MostraTelaElradex_atend appended below writes its own
            ' pnlPagto_enable as well.
            If gStandAlone <> 0 AndAlso SEG_PegaHabSalao(dbc, Session("gsUserID"), "CMDREC") Then
                sXML = sXML & "<pnlPagto_enable>1</pnlPagto_enable>"
            Else
                sXML = sXML & "<pnlPagto_enable>0</pnlPagto_enable>"
            End If

            If mCodCli <> "" Then
                Dim mXml As String
                mXml = ""
                CLI_MostraTela(True, mCodCli, mXml)
                If mXml <> "" Then
                    sXML = sXML & mXml
                End If
            End If

            ' An empty comanda code with vNovo True takes the new-comanda branches, and an empty
            ' mCodCli lists the professionals without appointments.
            sXML = sXML & DPI_MostraTelaElradex_atend("", mCodCli, True)

            POST_XML(sXML)
            dbc.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

    ''' <summary>
    ''' Saves the client form from the query string. It checks the document number and name, builds
    ''' a field list, then either inserts a new StCliente row under a newly generated code or
    ''' updates the row for txtCod. On success it posts &lt;CodCli&gt; with the code used; check
    ''' failures and SQL failures post an alert instead.
    ''' </summary>
    Public Sub CLI_Grava()
        Dim dbc As New SqlClient.SqlConnection
        Dim sSQL As String
        Dim mXML As String = ""
        Dim rdc As SqlClient.SqlDataReader
        Dim bNovoRegistro As Boolean
        Dim mCOdCli As String
        Dim mCodCGCCpf As String
        Dim mNomCli As String
        Dim mHistorico As String

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), dbc) Then

            mHistorico = ""
            bNovoRegistro = False
            mCOdCli = Request.QueryString("txtCod")
            ' Only the digits of the document are kept, so masked input with dots and dashes is
            ' accepted.
            mCodCGCCpf = gFunRetornaNumero(Request.QueryString("txtCodCgcCpf"))

            mNomCli = Request.QueryString("txtNomCli")


            sSQL = ""
            rdc = Nothing

            If Trim(mCodCGCCpf) <> "" Then
                ' A document of up to 11 digits is checked as a CPF and a longer one as a CNPJ; an
                ' empty document skips both checks.
                If Len(Trim(mCodCGCCpf)) <= 11 Then
                    If gFunCheckCPF(Trim(mCodCGCCpf)) = False Then
                        POST_SubMostraAlerta("CPF inválido", "")
                        dbc.Close()
                        Exit Sub
                    End If
                Else
                    If gFunCheckCGC(Trim(mCodCGCCpf)) = False Then
                        POST_SubMostraAlerta("CNPJ inválido", "")
                        dbc.Close()
                        Exit Sub
                    End If
                End If
            End If

            ' An empty txtCod means a new client, and only a new client must have a name.
            If mCOdCli = "" Then
                bNovoRegistro = True
                If Trim(mNomCli) = "" Then
                    POST_SubMostraAlerta("Nome inválido", "")
                    dbc.Close()
                    Exit Sub
                End If
            Else
                bNovoRegistro = False
            End If


            mHistorico = ""
            ' Each entry is "column = SQL value ;" and entries are separated by vbNullChar.
            ' gFunInsertUpdate turns the list into the INSERT text (mode 0) or the SET text (mode
            ' 1) used below, so one list serves both statements.
            mHistorico = mHistorico & "FlaProv        = 0;" & vbNullChar
            mHistorico = mHistorico & "DtaEdt         = GETDATE() ;" & vbNullChar
            mHistorico = mHistorico & "SALAO          = '" & gSalaoCorr & "' ;" & vbNullChar
            mHistorico = mHistorico & "NomCli         = '" & gFunTrataAspa(Trim(mNomCli)) & "' ;" & vbNullChar
            mHistorico = mHistorico & "EndUf          = '" & gFunTrataAspa(Request.QueryString("txtESTADO_txtTexto")) & "' ;" & vbNullChar
            mHistorico = mHistorico & "EndCid         = '" & gFunTrataAspa(Request.QueryString("txtCIDADE_txtTexto")) & "' ;" & vbNullChar
            mHistorico = mHistorico & "EndBai         = '" & gFunTrataAspa(Request.QueryString("txtBAIRRO_txtTexto")) & "' ;" & vbNullChar
            mHistorico = mHistorico & "EndLog         = '" & gFunTrataAspa(Request.QueryString("txtLOGRAD")) & "' ;" & vbNullChar
            mHistorico = mHistorico & "EndNom         = '" & gFunTrataAspa(Request.QueryString("txtENDERECO_txtTexto")) & "' ;" & vbNullChar
            mHistorico = mHistorico & "EndNum         = '" & gFunTrataAspa(Request.QueryString("txtNUMERO")) & "' ;" & vbNullChar
            mHistorico = mHistorico & "EMAIL          = '" & gFunTrataAspa(Request.QueryString("txtEMAIL")) & "' ;" & vbNullChar
            mHistorico = mHistorico & "FlaEmailYes    =  " & Str(Val(Request.QueryString("chkEmail"))) & " ;" & vbNullChar
            mHistorico = mHistorico & "EndCEP         = '" & gFunRetornaNumero(Request.QueryString("txtCEP")) & "' ;" & vbNullChar
            mHistorico = mHistorico & "CodCgcCpf      = '" & mCodCGCCpf & "' ;" & vbNullChar
            mHistorico = mHistorico & "FlaTipo1       =  " & Str(Val(Request.QueryString("cboTipo1_txtCodigo"))) & " ;" & vbNullChar
            mHistorico = mHistorico & "FlaTipo2       =  " & Str(Val(Request.QueryString("cboTipo2_txtCodigo"))) & " ;" & vbNullChar

            If Request.QueryString("txtDT_NASC") <> "" Then
                ' The date arrives as dd/mm/yyyy and is stored as yyyymmdd, so 25/12/1990 gives
                ' '19901225'. An empty field stores null.
                mHistorico = mHistorico & "DtaNasc    = '" & gFunTrataAspa(Mid(Request.QueryString("txtDT_NASC"), 7, 4) & Mid(Request.QueryString("txtDT_NASC"), 4, 2) & Mid(Request.QueryString("txtDT_NASC"), 1, 2)) & "' ;" & vbNullChar
            Else
                mHistorico = mHistorico & "DtaNasc    = null ;" & vbNullChar
            End If
            mHistorico = mHistorico & "NumTel         = '" & gFunTrataAspa(Request.QueryString("txtTEL_RES")) & "' ;" & vbNullChar
            mHistorico = mHistorico & "TEL_COM        = '" & gFunTrataAspa(Request.QueryString("txtTEL_COM")) & "' ;" & vbNullChar
            mHistorico = mHistorico & "TEL_CEL        = '" & gFunTrataAspa(Request.QueryString("txtTEL_CEL")) & "' ;" & vbNullChar
            mHistorico = mHistorico & "PROFISSAO      = '" & gFunTrataAspa(Request.QueryString("txtPROFISSAO")) & "' ;" & vbNullChar

            ' New codes are the salon prefix plus a six-digit sequence. The largest CodCli not
            ' above prefix & "999999" is read, and if it carries this prefix its sequence is
            ' incremented: prefix 01 with a largest code of 01000042 gives 01000043. If the
            ' largest code has another prefix, no row comes back, or the query fails, numbering
            ' starts at prefix & "000001".
            If bNovoRegistro Then
                sSQL = ""
                sSQL = sSQL & "SELECT "
                sSQL = sSQL & "   MAX(CodCli) AS CodCli "
                sSQL = sSQL & "FROM "
                sSQL = sSQL & "   StCliente "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   CodCli  <= '" & gSalaoCorr & "999999' "

                If gSubOpenDynaset(dbc, sSQL, rdc) Then
                    If rdc.Read Then
                        If Mid(gFunMostra(rdc, "CodCli", "00000000"), 1, 2) <> gSalaoCorr Then
                            mCOdCli = gSalaoCorr & "000001"
                        Else
                            mCOdCli = gSalaoCorr & Format(Val(Mid(gFunMostra(rdc, "CodCli", "00000000"), 3, 6)) + 1, "000000")
                        End If
                    Else
                        mCOdCli = gSalaoCorr & "000001"
                    End If
                    rdc.Close()
                Else
                    mCOdCli = gSalaoCorr & "000001"
                End If

                ' The code and creation date are appended only for inserts, so an update never
                ' changes either of them.
                mHistorico = mHistorico & "CodCli       = '" & (mCOdCli) & "' ;" & vbNullChar
                mHistorico = mHistorico & "DtaAdt   = GETDATE() ;" & vbNullChar

                sSQL = ""
                sSQL = sSQL & "INSERT INTO StCliente " & gFunInsertUpdate(mHistorico, 0) & " "
            Else
                sSQL = ""
                sSQL = sSQL & "UPDATE "
                sSQL = sSQL & "   StCliente "
                sSQL = sSQL & "SET "
                sSQL = sSQL & "   " & gFunInsertUpdate(mHistorico, 1) & " "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   CodCli = '" & gFunTrataAspa(mCOdCli) & "' "
            End If

            ' The code is set before the statement runs but is posted only when the statement
            ' succeeds.
            mXML = "<CodCli>" & mCOdCli & "</CodCli>"

            If Not gSubExecutaSQL(dbc, sSQL) Then
                POST_SubMostraAlerta(gFunRetHTML("Erro na gravação do cliente:" & gsErro), "")
            Else
                POST_XML(mXML)
            End If

            dbc.Close()

        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

End Class
