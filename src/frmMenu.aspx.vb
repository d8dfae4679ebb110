Imports System.Drawing

Partial Class frmMenu
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The license banner uses the same 5-day and 30-day thresholds as default.aspx, so both pages
    ''' show the same warning.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If gLic_DataUso < DateAdd(DateInterval.Day, 5, Now) Then
            lblLicenca.Text = "Versão Demo até " & Format(gLic_DataUso, "dd/MM/yyyy")
            lblLicenca.ForeColor = Color.Red
            lblLicenca.Font.Bold = True
            PnlLicenca.Visible = True
        ElseIf gLic_DataUso < DateAdd(DateInterval.Day, 30, Now) Then
            lblLicenca.Text = "Versão Demo até " & Format(gLic_DataUso, "dd/MM/yyyy")
            PnlLicenca.Visible = True
        Else
            PnlLicenca.Visible = False
        End If

        ' A missing session key also compares equal to "" in VB, so it redirects too.
        ' Response.Redirect with one argument ends the request, so the checks below run only for a
        ' logged-in ID.
        If Session("gsUserID") = "" Then
            Response.Redirect("default.aspx")
        Else
            Me.UserID.InnerHtml = Session("gsUserName")
        End If

        ' Login stores 1 or 0 in gsFlaTerProf, and VB converts 1 to True here.
        If Session("gsFlaTerProf") Then
            mnu_TerProf.Visible = True
        Else
            mnu_TerProf.Visible = False
        End If

        ' Each menu item follows one SEG_PegaHabSalao code for the user. CMD controls both Comanda
        ' and Agenda, while CONFIG, FEC, LIS and LISESTAT each control a single item. If the
        ' connection cannot be opened, all six items are hidden.
        Dim ConADM As SqlClient.SqlConnection = New SqlClient.SqlConnection
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), ConADM) Then
            Dim strUserID As String = Session("gsUserID")

            If SEG_PegaHabSalao(ConADM, strUserID, "CMD") = False Then
                mnu_Comanda.Visible = False
                mnu_Agenda.Visible = False
            Else
                mnu_Comanda.Visible = True
                mnu_Agenda.Visible = True
            End If

            If SEG_PegaHabSalao(ConADM, strUserID, "CONFIG") = False Then
                mnu_Config.Visible = False
            Else
                mnu_Config.Visible = True
            End If

            If SEG_PegaHabSalao(ConADM, strUserID, "FEC") = False Then
                mnu_Fecha.Visible = False
            Else
                mnu_Fecha.Visible = True
            End If

            If SEG_PegaHabSalao(ConADM, strUserID, "LIS") = False Then
                mnu_Lista.Visible = False
            Else
                mnu_Lista.Visible = True
            End If

            If SEG_PegaHabSalao(ConADM, strUserID, "LISESTAT") = True Then
                mnu_Estat.Visible = True
            Else
                mnu_Estat.Visible = False
            End If

            ConADM.Close()
        Else
            mnu_Comanda.Visible = False
            mnu_Agenda.Visible = False
            mnu_Config.Visible = False
            mnu_Fecha.Visible = False
            mnu_Lista.Visible = False
            mnu_Estat.Visible = False
        End If
    End Sub
End Class
