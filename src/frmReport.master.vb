Imports System.Data.SqlClient
Imports garroTo.modDB
Imports garroTo.modGL

''' <summary>
''' Master page for the reports: sends users without a session to the start page, shows who is
''' logged in, and enables or disables each report menu item from the user's permission codes.
''' </summary>
Public Class frmReport
    Inherits System.Web.UI.MasterPage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The report path is URL-encoded and passed as urldest to the start page.
        If Me.Session("gsUserID") = "" Then '-- Se a sessão expirar, a pagina do chamada será a de inicio
            Me.Response.Redirect("../default.aspx?urldest=" & Me.Server.UrlEncode("_report/frmReport.aspx"))
        Else
            ' The hidden field receives the user ID encrypted with Crypt and gWordCrypt rather
            ' than the raw value.
            gsCodUsuCxa.Value = Crypt(Me.Session("gsUserID"), gWordCrypt)
            UserID.InnerText = Me.Session("gsUserName")

            Dim DbSys As New SqlConnection

            ' If the database cannot be opened, no permission check runs and every menu item keeps
            ' the Enabled state it already had.
            If gSubAbreDatabase(Me.Session("UserDB"), Me.Session("Password"), DbSys) Then
              ' Try/Finally closes the connection even when a permission check or query throws.
              Try

                Dim lsSQL As String = ""
                Dim dr As SqlDataReader = Nothing

                ' Each SEG_PegaHabSalao call tests one permission code for the user: true enables
                ' the items it governs, false disables them; LISCOM enables two listing items
                ' directly and lets the sub-salon item be considered.
                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISCOM") Then
                    DivMenu.FindItem("mnuCom/MnuListaComissao").Enabled = True
                    DivMenu.FindItem("mnuCom/MnuListaComisAss").Enabled = True

                    ' The sub-salon item depends on how many rows HiCadSubSalao holds: a count of
                    ' 1 disables it, 2 or more enables it; if the query fails or returns no row it
                    ' is left unchanged.
                    lsSQL = ""
                    lsSQL = lsSQL & "SELECT "
                    lsSQL = lsSQL & "   COUNT(*) AS Qtde "
                    lsSQL = lsSQL & "FROM "
                    lsSQL = lsSQL & "   HiCadSubSalao "
                    If gSubOpenDynaset(DbSys, lsSQL, dr) Then
                        If dr.Read Then
                            If gFunMostra(dr, "Qtde", 0) > 1 Then
                                DivMenu.FindItem("mnuCom/mnuComissSubSal").Enabled = True
                            Else
                                DivMenu.FindItem("mnuCom/mnuComissSubSal").Enabled = False
                            End If
                        End If
                        dr.Close()
                    End If

                Else
                    ' Without LISCOM all three commission items are disabled, whatever the
                    ' sub-salon count.
                    DivMenu.FindItem("mnuCom/MnuListaComissao").Enabled = False
                    DivMenu.FindItem("mnuCom/MnuListaComisAss").Enabled = False
                    DivMenu.FindItem("mnuCom/mnuComissSubSal").Enabled = False
                End If

                ' The remaining blocks follow the same pattern, one code per item or group under
                ' mnuCom, mnuFinan, mnuOper and mnuRelac.
                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISSAI") Then
                    DivMenu.FindItem("mnuCom/MnuListaSaiProd").Enabled = True
                Else
                    DivMenu.FindItem("mnuCom/MnuListaSaiProd").Enabled = False
                End If

                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISVEN") Then
                    DivMenu.FindItem("mnuCom/MnuListaVenProd").Enabled = True
                Else
                    DivMenu.FindItem("mnuCom/MnuListaVenProd").Enabled = False
                End If

                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISCMD") Then
                    DivMenu.FindItem("mnuFinan/MnuListaElradex").Enabled = True
                Else
                    DivMenu.FindItem("mnuFinan/MnuListaElradex").Enabled = False
                End If

                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISCHQ") Then
                    DivMenu.FindItem("mnuFinan/mnuListaCheques").Enabled = True
                Else
                    DivMenu.FindItem("mnuFinan/mnuListaCheques").Enabled = False
                End If

                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISCCC") Then
                    DivMenu.FindItem("mnuFinan/mnuListaCCredito").Enabled = True
                Else
                    DivMenu.FindItem("mnuFinan/mnuListaCCredito").Enabled = False
                End If

                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISCAX") Then
                    DivMenu.FindItem("mnuFinan/mnuListaCaixinha").Enabled = True
                Else
                    DivMenu.FindItem("mnuFinan/mnuListaCaixinha").Enabled = False
                End If

                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISCLIPEN") Then
                    DivMenu.FindItem("mnuFinan/mnuRelCliPend").Enabled = True
                Else
                    DivMenu.FindItem("mnuFinan/mnuRelCliPend").Enabled = False
                End If

                ' One code, LISCONF, governs the three operation items together.
                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISCONF") Then
                    DivMenu.FindItem("mnuOper/mnuConfElradex").Enabled = True
                    DivMenu.FindItem("mnuOper/mnuLisOcoCom").Enabled = True
                    DivMenu.FindItem("mnuOper/mnuLisOcoAge").Enabled = True
                Else
                    DivMenu.FindItem("mnuOper/mnuConfElradex").Enabled = False
                    DivMenu.FindItem("mnuOper/mnuLisOcoCom").Enabled = False
                    DivMenu.FindItem("mnuOper/mnuLisOcoAge").Enabled = False
                End If

                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISSER") Then
                    DivMenu.FindItem("mnuRelac/MnuListaServ").Enabled = True
                Else
                    DivMenu.FindItem("mnuRelac/MnuListaServ").Enabled = False
                End If

                ' LISSERCLI and LISSERPRO control separate product listing items, MnuListaProd and
                ' MnuListaProd2.
                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISSERCLI") Then
                    DivMenu.FindItem("mnuRelac/MnuListaProd").Enabled = True
                Else
                    DivMenu.FindItem("mnuRelac/MnuListaProd").Enabled = False
                End If

                If SEG_PegaHabSalao(DbSys, Me.Session("gsUserID"), "LISSERPRO") Then
                    DivMenu.FindItem("mnuRelac/MnuListaProd2").Enabled = True
                Else
                    DivMenu.FindItem("mnuRelac/MnuListaProd2").Enabled = False
                End If

              Finally
                DbSys.Close()
              End Try

            End If

        End If
    End Sub

End Class
