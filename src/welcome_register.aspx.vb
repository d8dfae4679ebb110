' Validates a registration form, then inserts or updates a customer row keyed by e-mail and this
' machine's Windows serial number, and redirects to the instruction page. Validation stops at the
' first failing field, marks its validator invalid and focuses that field. The database write runs
' only if the connection opens. If the connection fails, the write is skipped without any message
' and the redirect still happens.
Imports System.Data.SqlClient
Imports System.Management


Public Class welcome_register
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Fields are checked in order, e-mail and then contact name; the phone is never checked and is
    ''' saved as typed.
    ''' </summary>
    Protected Sub cmdIniciar_Click(sender As Object, e As System.EventArgs) Handles cmdIniciar.Click

        ' valida dados

        ' e-mail
        If Trim(txtEMail.Text) = "" Then
            Val_txtEMail.IsValid = False
            Val_txtEMail.ErrorMessage = "EMail não foi preenchido"
            txtEMail.Focus()
            Exit Sub
        Else
            If Not EmailAddressCheck(txtEMail.Text) Then
                Val_txtEMail.IsValid = False
                Val_txtEMail.ErrorMessage = "EMail inválido"
                txtEMail.Focus()
                Exit Sub
            End If
        End If

        ' Nome do Contato
        If Len(Trim(txtNomContato.Text)) < 2 Then
            Val_txtNomContato.IsValid = False
            Val_txtNomContato.ErrorMessage = "Contato deve ser preenchida"
            txtNomContato.Focus()
            Exit Sub
        End If

        'conexoes
        Dim strConn As String
        Dim strUsr As String = "<USUARIO_BD>"
        Dim strPwd As String = "<SENHA_BD>"
        Dim strServer As String = "sqlserver.cadastro.example"
        Dim strDBase As String = "bdcadastro"
        Dim oCon As New SqlConnection


        ' cria string de acesso
        strConn = "server=" & strServer & ";User ID=" & strUsr & ";Password=" & strPwd & ";database=" & strDBase & ""

        ' abre conexão
        Dim semErro As Boolean = False
        ' Opening is attempted on its own, so a failure only sets semErro instead of raising an
        ' error page.
        Try
            ' Abre conexao
            oCon = New SqlConnection(strConn)
            oCon.Open()


        Catch excSQL As SqlException
            semErro = True


        Catch excEx As Exception
            semErro = True

        End Try

        ' se passou no teste da conexão
        If Not semErro Then
          ' The Finally block disposes the connection whether the write succeeds or throws; an
          ' exception from the query or the command still propagates.
          Try
            ' le serial do sistema operacional
            Dim szSerial As String
            szSerial = ""

            Dim searcherHD As New ManagementObjectSearcher("Select * from Win32_OperatingSystem")
            Dim queryCollectionHD As ManagementObjectCollection = searcherHD.Get()
            ' If the query returns several rows, the serial from the last row is kept; if it
            ' returns none, an empty key is stored.
            For Each m_Serial As ManagementObject In queryCollectionHD
                szSerial = m_Serial("SerialNumber").ToString
            Next

            ' grava cliente na tabela StCliente_SalaoCab
            Dim sSQL As String = ""
            ' A new e-mail and serial pair is inserted with DtaAdt set, while an existing pair
            ' gets its name, phone and DtaAlt updated.
            sSQL = "IF NOT EXISTS (SELECT * FROM StCliente_SalaoCab WHERE SerialKey = @SerialKey and EMail = @EMail ) "
            sSQL = sSQL & "  INSERT INTO StCliente_SalaoCab ("
            sSQL = sSQL & "     EMail, "
            sSQL = sSQL & "     SerialKey, "
            sSQL = sSQL & "     NomCon, "
            sSQL = sSQL & "     NumTel, "
            sSQL = sSQL & "     DtaAdt"
            sSQL = sSQL & ") VALUES ("
            sSQL = sSQL & "     @EMail, "
            sSQL = sSQL & "     @SerialKey, "
            sSQL = sSQL & "     @NomCon, "
            sSQL = sSQL & "     @NumTel, "
            sSQL = sSQL & "     getdate()"
            sSQL = sSQL & "     ) "
            sSQL = sSQL & "ELSE "
            sSQL = sSQL & "UPDATE "
            sSQL = sSQL & "   StCliente_SalaoCab "
            sSQL = sSQL & "SET "
            sSQL = sSQL & "   NomCon = @NomCon, "
            sSQL = sSQL & "   NumTel = @NumTel, "
            sSQL = sSQL & "   DtaAlt = getdate() "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   SerialKey = @SerialKey and "
            sSQL = sSQL & "   EMail = @EMail "
            ' The same @EMail and @SerialKey values serve the existence check, the insert and the
            ' update.
            Using oCmd As New SqlCommand(sSQL, oCon)
                oCmd.Parameters.AddWithValue("@EMail", Me.txtEMail.Text)
                oCmd.Parameters.AddWithValue("@SerialKey", szSerial)
                oCmd.Parameters.AddWithValue("@NomCon", Me.txtNomContato.Text)
                oCmd.Parameters.AddWithValue("@NumTel", Me.txtNumTel.Text)
                oCmd.ExecuteNonQuery()
            End Using
          Finally
            oCon.Dispose()
          End Try

        End If

        ' vai para a instrução e liberação do sistema
        Response.Redirect("welcome_instrucao.aspx")


    End Sub
End Class
