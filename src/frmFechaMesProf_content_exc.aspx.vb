Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic

Public Class frmFechaMesProf_content_exc
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' The grid is built on every request, including postbacks, and no session check is made first.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mSubCarregaTela()
    End Sub

    ''' <summary>
    ''' Builds the same per-professional, per-day layout in two passes. The first query creates one
    ''' row per professional with cells named by ID, and the second writes the daily net values and
    ''' running totals into those cells.
    ''' </summary>
    Private Sub mSubCarregaTela()
        Dim rowTable As TableRow
        Dim colTable As TableCell
        Dim cmdDatabase = New SqlConnection
        Dim StrSQL As String = ""

        Dim MesAno As String = Request.QueryString("MesAno")

        ' Characters 1-2 of MesAno give the month and characters 4-7 the year. dtDataFim, the
        ' first day of the next month, is an exclusive bound in the loops and in the SQL.
        Dim dtDataIni As Date = DateSerial(CInt(Mid(MesAno, 4, 4)), CInt(Mid(MesAno, 1, 2)), 1)
        Dim dtDataFim As Date = DateAdd(DateInterval.Month, 1, dtDataIni)

        Dim perMesHead01 As String = ""

        rowTable = New TableRow
        colTable = New TableCell

        ' If the database cannot be opened, no rows are added to sprDetalhe.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cmdDatabase) Then
          ' The Finally block closes the connection even when building the grid throws, for
          ' example on a date value that cannot be formatted.
          Try
            Dim drAccess As SqlDataReader = Nothing
            Dim dtDataTmp As Date

            StrSQL = ""
            drAccess = Nothing

            'Cabeçalho do Mês ==================================
            rowTable = New TableRow
            rowTable.TableSection = TableRowSection.TableHeader

            colTable = New TableCell
            ' Styling goes through mSubClass with the class names as text. For body cells the
            ' trMesRow class is included in each cell's list, because the row itself is given no
            ' class.
            mSubClass(colTable, "tblDetCab tbCenter")
            colTable.Style.Add("min-width", Trim(96) & "px")
            colTable.Text = "Profissional"
            rowTable.Cells.Add(colTable)

            dtDataTmp = dtDataIni
            ' Adds one column per calendar day: 31 for month 01, and 28 or 29 for month 02.
            Do While dtDataTmp < dtDataFim
                colTable = New TableCell
                mSubClass(colTable, "tblDetCab tbCenter")
                colTable.Style.Add("min-width", Trim(60) & "px")
                colTable.Text = Format(dtDataTmp, "dd") & "-" & Format(dtDataTmp, "ddd")
                rowTable.Cells.Add(colTable)
                dtDataTmp = DateAdd(DateInterval.Day, 1, dtDataTmp)
            Loop

            colTable = New TableCell
            mSubClass(colTable, "tblDetCab tbCenter")
            colTable.Style.Add("min-width", Trim(72) & "px")
            colTable.Text = "Total"
            rowTable.Cells.Add(colTable)

            sprDetalhe.Rows.Add(rowTable)

            ' Returns one row per professional code with movement in the month for the current
            ' salon. MAX yields one abbreviation per group, and it is NULL when the left join
            ' finds no HICDFUNC record.
            StrSQL = ""
            StrSQL = StrSQL & "SELECT "
            StrSQL = StrSQL & "     HIMVITEM.CODFUNC, "
            StrSQL = StrSQL & "     MAX(HICDFUNC.ABREV) AS ABREV "
            StrSQL = StrSQL & "FROM "
            StrSQL = StrSQL & "     HIMVITEM "
            StrSQL = StrSQL & "     LEFT JOIN HICDFUNC "
            StrSQL = StrSQL & "       ON HICDFUNC.SALAO = HIMVITEM.SALAO AND "
            StrSQL = StrSQL & "          HICDFUNC.CODIGO = HIMVITEM.CODFUNC "
            StrSQL = StrSQL & "     LEFT JOIN HICADSRV "
            StrSQL = StrSQL & "        ON HICADSRV.CODIGO = HIMVITEM.SERV "
            StrSQL = StrSQL & "WHERE "
            StrSQL = StrSQL & "     HIMVITEM.DATA      >= '" & Format(dtDataIni, "yyyyMMdd") & "' AND "
            StrSQL = StrSQL & "     HIMVITEM.DATA      <  '" & Format(dtDataFim, "yyyyMMdd") & "' AND "
            StrSQL = StrSQL & "     HIMVITEM.SALAO = '" & Replace(gSalaoCorr, "'", "''") & "' "

            StrSQL = StrSQL & "GROUP BY "
            StrSQL = StrSQL & "     HIMVITEM.CODFUNC "
            StrSQL = StrSQL & "ORDER BY "
            StrSQL = StrSQL & "     HIMVITEM.CODFUNC "

            If modDB.gSubOpenDynaset(cmdDatabase, StrSQL, drAccess) Then
                Do While drAccess.Read
                    rowTable = New TableRow

                    colTable = New TableCell
                    mSubClass(colTable, "trMesRow lblTotal01")
                    colTable.Text = gFunMostra(drAccess, "ABREV", "")
                    rowTable.Cells.Add(colTable)

                    dtDataTmp = dtDataIni
                    Do While dtDataTmp < dtDataFim
                        colTable = New TableCell
                        mSubClass(colTable, "trMesRow SayTotal01")
                        ' The IDs PRO_<CODFUNC>_<dd> and PRO_<CODFUNC>_TOT are the only link to
                        ' the second pass, which rebuilds the same strings for FindControl.
                        colTable.ID = "PRO_" & gFunMostra(drAccess, "CODFUNC", "") & "_" & Format(dtDataTmp, "dd")
                        rowTable.Cells.Add(colTable)
                        dtDataTmp = DateAdd(DateInterval.Day, 1, dtDataTmp)
                    Loop

                    colTable = New TableCell
                    mSubClass(colTable, "trMesRow SayTotalGer01")
                    colTable.ID = "PRO_" & gFunMostra(drAccess, "CODFUNC", "") & "_TOT"
                    rowTable.Cells.Add(colTable)

                    sprDetalhe.Rows.Add(rowTable)

                Loop

                drAccess.Close()
            End If

            ' Computes the net value per professional and day as the total item value minus a
            ' per-item deduction. The deduction is VlrDesEstac if present, otherwise 0 for a zero
            ' or null value, otherwise the service's VlrEstac (0 if absent). With items of 80 (no
            ' VlrDesEstac, VlrEstac 8) and 0, the day shows 72.
            StrSQL = ""
            StrSQL = StrSQL & "SELECT "
            StrSQL = StrSQL & "     HIMVITEM.CODFUNC, "
            StrSQL = StrSQL & "     HIMVITEM.DATA, "
            StrSQL = StrSQL & "     SUM(HIMVITEM.VALOR_TOT) - SUM((CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) as SumValor_Tot "
            StrSQL = StrSQL & "FROM "
            StrSQL = StrSQL & "     HIMVITEM "
            StrSQL = StrSQL & "     LEFT JOIN HICDFUNC "
            StrSQL = StrSQL & "       ON HICDFUNC.SALAO = HIMVITEM.SALAO AND "
            StrSQL = StrSQL & "          HICDFUNC.CODIGO = HIMVITEM.CODFUNC "
            StrSQL = StrSQL & "     LEFT JOIN HICADSRV "
            StrSQL = StrSQL & "        ON HICADSRV.CODIGO = HIMVITEM.SERV "
            StrSQL = StrSQL & "WHERE "
            StrSQL = StrSQL & "     HIMVITEM.DATA      >= '" & Format(dtDataIni, "yyyyMMdd") & "' AND "
            StrSQL = StrSQL & "     HIMVITEM.DATA      <  '" & Format(dtDataFim, "yyyyMMdd") & "' AND "
            StrSQL = StrSQL & "     HIMVITEM.SALAO = '" & Replace(gSalaoCorr, "'", "''") & "' "

            StrSQL = StrSQL & "GROUP BY "
            StrSQL = StrSQL & "     HIMVITEM.CODFUNC, "
            StrSQL = StrSQL & "     HIMVITEM.DATA "

            StrSQL = StrSQL & "ORDER BY "
            StrSQL = StrSQL & "     HIMVITEM.CODFUNC, "
            StrSQL = StrSQL & "     HIMVITEM.DATA "

            If modDB.gSubOpenDynaset(cmdDatabase, StrSQL, drAccess) Then
                Dim vlrEstacAtu As decimal
                Dim FuncAtu As String

                FuncAtu = ""
                vlrEstacAtu = 0

                ' Rows come sorted by code and date, so a change of CODFUNC closes out the
                ' previous professional. Its running sum goes into its TOT cell and the sum
                ' restarts at zero.
                Do While drAccess.Read
                    If FuncAtu <> gFunMostra(drAccess, "CODFUNC", 0) Then

                        If FuncAtu <> "" Then
                            Dim SayColAtu As TableCell = CType(FindControl("PRO_" & FuncAtu & "_TOT"), TableCell)
                            If SayColAtu IsNot Nothing Then
                                SayColAtu.Text = Format(vlrEstacAtu, "#,##0.00")
                            End If
                        End If

                        FuncAtu = gFunMostra(drAccess, "CODFUNC", 0)
                        vlrEstacAtu = 0
                    End If

                    ' The day is taken from DATA to pick the column. A value with no matching cell
                    ' is neither shown nor counted.
                    Dim SayCol = CType(FindControl("PRO_" & gFunMostra(drAccess, "CODFUNC", "") & "_" & Format(gFunMostra(drAccess, "DATA", ""), "dd")), TableCell)

                    If SayCol IsNot Nothing Then
                        SayCol.Text = Format(gFunMostra(drAccess, "SumValor_Tot", 0), "#,##0.00")
                        vlrEstacAtu = vlrEstacAtu + gFunMostra(drAccess, "SumValor_Tot", 0)
                    End If

                Loop

                ' The final professional has no following code change, so its total is written
                ' after the loop.
                If FuncAtu <> "" Then
                    Dim SayColAtu As TableCell = CType(FindControl("PRO_" & FuncAtu & "_TOT"), TableCell)
                    If SayColAtu IsNot Nothing Then
                        SayColAtu.Text = Format(vlrEstacAtu, "#,##0.00")
                    End If
                End If

                drAccess.Close()
            End If

          Finally
            cmdDatabase.Close()
          End Try
        End If

    End Sub
End Class
