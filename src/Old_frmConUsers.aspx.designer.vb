Option Strict On
Option Explicit On


Partial Public Class Old_frmConUsers

    '''<summary>
    '''frmConUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmConUsers As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''PnlUser_disable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlUser_disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtAbrev control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAbrev As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCodigo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodigo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboCargo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboCargo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtNome control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNome As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PnlSenha control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlSenha As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtSenha control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSenha As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtConfSenha control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtConfSenha As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboTipoProf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboTipoProf As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboQtdAte control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboQtdAte As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtComiss control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtComiss As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtComissAssi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtComissAssi As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboEquipe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboEquipe As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtHorIni1_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni1_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni1 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorIni1_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni1_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni2 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorIni1_3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni1_3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni3 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorIni1_4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni1_4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni4 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorIni1_5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni1_5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni5 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorIni1_6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni1_6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni6 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorIni1_7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni1_7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni7 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorFim1_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim1_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim1 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorFim1_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim1_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim2 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorFim1_3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim1_3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim3 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorFim1_4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim1_4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim4 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorFim1_5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim1_5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim5 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorFim1_6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim1_6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim6 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorFim1_7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim1_7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim7 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtHorIni2_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni2_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni2_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni2_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni2_3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni2_3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni2_4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni2_4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni2_5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni2_5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni2_6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni2_6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni2_7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni2_7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim2_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim2_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim2_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim2_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim2_3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim2_3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim2_4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim2_4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim2_5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim2_5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim2_6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim2_6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim2_7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim2_7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PnlDescFunc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlDescFunc As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtPerDesSer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPerDesSer As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPerDesPro control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPerDesPro As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PnlHabilitacao_Container control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlHabilitacao_Container As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TABFUNHAB control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TABFUNHAB As Global.System.Web.UI.WebControls.HiddenField
End Class
