' Renders a hidden, absolutely positioned search panel as the content of a WebControl, and
' rebuilds its child controls from scratch through vRenderControl each time the outer tag's
' attributes are written. The panel is a DIV that holds two parts: a header DIV with an empty
' header table, and a scrolling DIV with an empty body table. The control therefore emits
' structure and styling but no rows. Building the children inside AddAttributesToRender still puts
' them in the output, because that method runs before the contents are rendered.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace MagCombo20_Panel.AspNet.VB.Controls
<AspNetHostingPermission(Security.Permissions.SecurityAction.Demand, Level:=AspNetHostingPermissionLevel.Minimal), AspNetHostingPermission(Security.Permissions.SecurityAction.InheritanceDemand, Level:=AspNetHostingPermissionLevel.Minimal), ToolboxData("<{0}:MagCombo_panel runat=""server""> </{0}:MagCombo_panel>")> _
    Public Class MagCombo_panel
    Inherits WebControl

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds the panel tree and appends it to Controls. Calling it twice without clearing Controls
    ''' would add a second copy with the same IDs, which is why AddAttributesToRender clears
    ''' Controls first.
    ''' </summary>
    Public Sub vRenderControl()
        Dim pnlMagComboPesquisa As New System.Web.UI.HtmlControls.HtmlGenericControl
        pnlMagComboPesquisa.TagName = "DIV"
        pnlMagComboPesquisa.ID = "magcombo_pnlPesquisa"
        pnlMagComboPesquisa.Attributes.Add("class", "MagCombo_pnlPesquisa")
        pnlMagComboPesquisa.Attributes.Add("MagCombo", "1")
        ' The panel starts hidden and absolutely positioned with a high z-index, so it takes no
        ' space in the page flow and, once shown, sits above most other content.
        pnlMagComboPesquisa.Style.Add("display", "none")
        pnlMagComboPesquisa.Style.Add("padding", "0")
        pnlMagComboPesquisa.Style.Add("margin", "0")
        pnlMagComboPesquisa.Style.Add("position", "absolute")
        pnlMagComboPesquisa.Style.Add("z-index", "9000")

        Dim objpnlHeader As New System.Web.UI.HtmlControls.HtmlGenericControl
        objpnlHeader.TagName = "DIV"
        Dim objTabHeader As New System.Web.UI.HtmlControls.HtmlTable
        objTabHeader.ID = "magcombo_tabPesCliente_Header"
        objTabHeader.Border = 0
        objTabHeader.CellPadding = 0
        objTabHeader.CellSpacing = 0
        objTabHeader.Style.Add("padding", "0")
        objTabHeader.Style.Add("margin", "0")
        objTabHeader.Attributes.Add("class", "MagCombo_tabPesCliente_Header")

        objpnlHeader.Controls.Add(objTabHeader)
        pnlMagComboPesquisa.Controls.Add(objpnlHeader)

        Dim objpnlScroll As New System.Web.UI.HtmlControls.HtmlGenericControl
        objpnlScroll.TagName = "DIV"
        objpnlScroll.ID = "magcombo_pnlScroll"
        objpnlScroll.Style.Add("padding", "0")
        objpnlScroll.Style.Add("margin", "0")
        objpnlScroll.Attributes.Add("MagCombo", "1")
        objpnlScroll.Style.Add("overflow", "auto")
        ' The fixed 128px height with overflow auto makes the body table scroll inside this DIV,
        ' while the header table, in its own DIV, stays in place above it.
        objpnlScroll.Style.Add("height", "128px")
        Dim objTab As New System.Web.UI.HtmlControls.HtmlTable
        objTab.ID = "magcombo_tabPesCliente"
        objTab.Border = 0
        objTab.CellPadding = 0
        objTab.CellSpacing = 0
        objTab.Style.Add("padding", "0")
        objTab.Style.Add("margin", "0")
        objTab.Attributes.Add("class", "MagCombo_tabPesCliente")
        objTab.Style.Add("float", "left")
        objpnlScroll.Controls.Add(objTab)

        pnlMagComboPesquisa.Controls.Add(objpnlScroll)

        ' resolver a chamada fora do background para não duplicar o form
        Controls.Add(pnlMagComboPesquisa)

    End Sub

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)

    End Sub

    ''' <summary>
    ''' The child controls are cleared and rebuilt on every render, so anything added to Controls
    ''' elsewhere is lost. MyBase.AddAttributesToRender is called, so the outer tag keeps the
    ''' WebControl's own attributes.
    ''' </summary>
    Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
        MyBase.AddAttributesToRender(writer)
        Me.Controls.Clear()
        vRenderControl()

    End Sub

End Class
End Namespace
