Imports System.Data.SqlClient

Public Class frmConServico
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' The family dropdown is rebuilt on every load, postbacks included, from TabGrpElradex sorted
    ''' by DesGrp.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Master.SetSelMenu("mnuCon/mnuConSer")

        ' If the database cannot be opened, the dropdown keeps whatever items it already had.
        Dim Y As New System.Data.SqlClient.SqlConnection

        'Seleciona famílias de serviços
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), Y) Then
            Dim X As SqlDataReader = Nothing
            Dim Sql As String = ""
            Sql = ""
            Sql = Sql & "SELECT "
            Sql = Sql & "   CODGRP, "
            Sql = Sql & "   DesGrp "
            Sql = Sql & "FROM "
            Sql = Sql & "   TabGrpElradex "
            Sql = Sql & "ORDER BY "
            Sql = Sql & "   DesGrp "
            ' The selection is saved before Items.Clear would discard it, then restored only if
            ' that code is still in the new list.
            Dim strSel As String = cboCodFam.SelectedValue
            cboCodFam.Items.Clear()
            cboCodFam.Items.Add(New ListItem("Todos", ""))
            If gSubOpenDynaset(Y, Sql, X) Then
                While X.Read
                    cboCodFam.Items.Add(New ListItem(gFunMostra(X, "DesGrp", ""), gFunMostra(X, "CODGRP", "")))
                End While
                X.Close()
            End If
            If cboCodFam.Items.FindByValue(strSel) IsNot Nothing Then
                cboCodFam.SelectedValue = strSel
            End If
            Y.Close()
        End If
    End Sub

End Class
