Option Strict On
Option Explicit On


Partial Public Class frmConSalao

    '''<summary>
    '''txtDocCGC control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDocCGC As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNomEmp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNomEmp As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtRazSoc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRazSoc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEndLog control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEndLog As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEndNom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEndNom As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEndNum control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEndNum As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEndCpl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEndCpl As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEndBai control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEndBai As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEndCid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEndCid As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEndUFE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEndUFE As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEndCEP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEndCEP As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtInsMun control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtInsMun As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtSerRPS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSerRPS As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCodSerNFE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodSerNFE As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboISSRetido control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboISSRetido As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtEmail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEmail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtAliISS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAliISS As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cbogStandAlone control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbogStandAlone As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cbognFlaPendura control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbognFlaPendura As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cbognParFechaPend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbognParFechaPend As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cbognParDescValor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbognParDescValor As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtgMaxDesCxa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtgMaxDesCxa As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtgMaxDesAju control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtgMaxDesAju As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cbogParArred control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbogParArred As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cbogCxaAjud control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbogCxaAjud As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cbogParShowValor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbogParShowValor As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cbogImprCart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbogImprCart As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtHorIni1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorIni7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorIni7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHorFim7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHorFim7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''gsCodUsuCxa_tmp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gsCodUsuCxa_tmp As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Master property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Public Shadows ReadOnly Property Master() As garroTo.frmConfig1
        Get
            Return CType(MyBase.Master, garroTo.frmConfig1)
        End Get
    End Property
End Class
