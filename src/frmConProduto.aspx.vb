Option Strict Off
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Public Class frmConProduto
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Master.SetSelMenu("mnuCon/mnuConPro")
        Dim SqlDB As New SqlConnection
        ' Only when the database opens with the session's credentials is the list rebuilt;
        ' otherwise it is left as it was restored from the request.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), SqlDB) = True Then
            Dim rs As SqlDataReader = Nothing
            Dim strSQL As String = ""
            strSQL = ""
            strSQL += "SELECT "
            strSQL += "   CODFAM, "
            strSQL += "   DESCRICAO "
            strSQL += "FROM "
            strSQL += "   StFamilia "
            strSQL += "ORDER BY "
            strSQL += "   DESCRICAO "

            ' Runs on every request, postbacks included; clearing first keeps restored items from
            ' doubling.
            Dim strSel As String = cboCodFam.SelectedValue
            cboCodFam.Items.Clear()
            cboCodFam.Items.Add(New ListItem("Todos", ""))
            If gSubOpenDynaset(SqlDB, strSQL, rs) = True Then
                Do While rs.Read
                    ' Shows the description; the value is the CODFAM code.
                    cboCodFam.Items.Add(New ListItem(gFunMostra(rs, "DESCRICAO", ""), gFunMostra(rs, "CODFAM", "")))
                Loop
                rs.Close()
            End If
            If cboCodFam.Items.FindByValue(strSel) IsNot Nothing Then
                cboCodFam.SelectedValue = strSel
            End If
        End If
        ' Runs even when opening failed, since closing an unopened SqlConnection does not throw.
        SqlDB.Close()
    End Sub

End Class
