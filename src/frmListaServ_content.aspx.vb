' Builds a printable list of services from HICADSRV grouped by family, with code, description and
' price columns. Page_Load turns away requests without a session user and loads data only on
' postback, when mSubCarregaTela opens the session database and calls gSubImprimeComiss. That
' method writes the title and a three-column header into sprDetalhe, then reads the services
' ordered by family and code, adding a title row whenever the family text changes and alternating
' item rows beneath it.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Public Class frmListaServ_content
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' Without a session user the enclosing window is sent to the error page, with the message
        ' and return URL left in Session for it.
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub
        End If

        ' Only a postback loads data; the first request renders with Timer1 enabled, and any
        ' postback disables it.
        If IsPostBack Then
            Call mSubCarregaTela()
        End If

        Timer1.Enabled = IIf(Not IsPostBack, True, False)

    End Sub

    ''' <summary>
    ''' On a failed open only pnlErro is shown, with the gsErro text; PnlContent2 is made visible
    ''' only after the grid is filled.
    ''' </summary>
    Private Sub mSubCarregaTela()

        Dim vDb_Cab As New SqlConnection

        'Abre data-base
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), vDb_Cab) Then
            Call gSubImprimeComiss(vDb_Cab)
            PnlContent2.Visible = True
            vDb_Cab.Close()
        Else
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If

    End Sub

    Public Sub gSubImprimeComiss(ByVal vDbSys As SqlConnection)

        Dim xTb As SqlDataReader = Nothing
        Dim xCell As TableCell
        Dim strSql As String
        Dim i As Integer
        Dim strFam As String = ""
        Dim strTitTela As String = ""
        Dim LinhaTitulo As New TableRow

        strFam = ""
        strTitTela = ""
        xCell = New TableCell

        strTitTela = "Lista de Serviços"

        header_print.InnerText = strTitTela

        ' Prepara o Cabecalho
        Dim LinhaCabec As New TableRow
        LinhaCabec.TableSection = TableRowSection.TableHeader

        Dim NewCol As New TableCell
        NewCol.Attributes.Add("class", "tblDetCab tbCenter")
        NewCol.Style.Add("width", Trim(120) & "px")
        NewCol.Text = "Código"
        LinhaCabec.Cells.Add(NewCol)

        NewCol = New TableCell
        NewCol.Attributes.Add("class", "tblDetCab tbCenter")
        NewCol.Style.Add("width", Trim(360) & "px")
        NewCol.Text = "Serviço"
        LinhaCabec.Cells.Add(NewCol)

        NewCol = New TableCell
        NewCol.Attributes.Add("class", "tblDetCab tbCenter")
        NewCol.Style.Add("width", Trim(96) & "px")
        NewCol.Text = "Preço"
        LinhaCabec.Cells.Add(NewCol)

        sprDetalhe.Rows.Add(LinhaCabec)


        ' Ordering by FAMILIA first is required: the loops below start a new group whenever
        ' FAMILIA differs from the current family, so unordered rows would repeat family titles.
        strSql = "Select * from HICADSRV order by FAMILIA,CODIGO "


        ' Carrega Registros de Serviços
        i = 0
        If gSubOpenDynaset(vDbSys, strSql, xTb) Then
            Dim vLastRecord As Boolean = True
            If xTb.Read() Then
                vLastRecord = False
            Else
                vLastRecord = True
            End If
            ' Each outer pass adds a title row spanning all three columns, then that family's
            ' rows, with tipo alternating 1, 2 from the start of each family.
            While Not vLastRecord
                strFam = gFunMostra(xTb, "FAMILIA", "")

                LinhaTitulo = New TableRow()
                LinhaTitulo.Attributes.Add("class", "tdHeadProf")
                xCell = New TableCell
                xCell.Text = "Família : " & strFam
                xCell.ColumnSpan = 3

                xCell.Style.Add("text-align", "left")
                LinhaTitulo.Cells.Add(xCell)
                sprDetalhe.Rows.Add(LinhaTitulo)

                i = 0
                While Not vLastRecord

                    ' The row whose family differs is left unread, so it starts the next group.
                    If strFam <> gFunMostra(xTb, "FAMILIA", "") Then Exit While

                    LinhaTitulo = New TableRow
                    LinhaTitulo.Attributes.Add("class", "tdDetTd")
                    If i Mod 2 = 0 Then
                        LinhaTitulo.Attributes.Add("tipo", "1")
                    Else
                        LinhaTitulo.Attributes.Add("tipo", "2")
                    End If
                    i = i + 1

                    xCell = New TableCell
                    xCell.Text = gFunMostra(xTb, "CODIGO", "")
                    xCell.Style.Add("text-align", "left")
                    LinhaTitulo.Cells.Add(xCell)

                    xCell = New TableCell
                    xCell.Text = gFunMostra(xTb, "ESPECIFICA", "")
                    xCell.Style.Add("text-align", "left")
                    LinhaTitulo.Cells.Add(xCell)

                    xCell = New TableCell
                    ' PRECO is shown with digit grouping and two decimals, so 80 becomes 80.00.
                    xCell.Text = Format(gFunMostra(xTb, "PRECO", 0), "#,##0.00")
                    xCell.Style.Add("text-align", "right")
                    LinhaTitulo.Cells.Add(xCell)

                    sprDetalhe.Rows.Add(LinhaTitulo)
                    If xTb.Read() Then
                        vLastRecord = False
                    Else
                        vLastRecord = True
                    End If
                End While
            End While

            ' The reader is closed before mSubCarregaTela closes the connection.
            xTb.Close()
        End If


    End Sub

End Class
