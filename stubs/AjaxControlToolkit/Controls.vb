' Stand-in for the AjaxControlToolkit controls the pages declare, with only the members the markup
' sets (TargetControlID). Extenders render nothing; TabContainer and TabPanel render their content;
' ToolkitScriptManager is a plain ScriptManager.
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Global.AjaxControlToolkit

    Public MustInherit Class ExtenderControlBase
        Inherits Control
        Public Property TargetControlID As String
    End Class

    Public Class ValidatorCalloutExtender
        Inherits ExtenderControlBase
    End Class

    Public Class MaskedEditExtender
        Inherits ExtenderControlBase
    End Class

    Public Class CalendarExtender
        Inherits ExtenderControlBase
    End Class

    Public Class PopupControlExtender
        Inherits ExtenderControlBase
    End Class

    Public Class ToolkitScriptManager
        Inherits ScriptManager
    End Class

    <ParseChildren(True, "TabPanels"), PersistChildren(False)>
    Public Class TabContainer
        Inherits WebControl
        Private ReadOnly mTabs As New List(Of TabPanel)

        <PersistenceMode(PersistenceMode.InnerDefaultProperty)>
        Public ReadOnly Property TabPanels As List(Of TabPanel)
            Get
                Return mTabs
            End Get
        End Property

        ''' <summary>
        ''' Panels are only added as children, so every panel's content renders at once with no tab
        ''' headers, unlike the toolkit's TabContainer, which shows one active tab.
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            For Each vTab As TabPanel In mTabs
                Controls.Add(vTab)
            Next
        End Sub

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            EnsureChildControls()
            MyBase.OnInit(e)
        End Sub
    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class TabPanel
        Inherits WebControl

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateInstance(TemplateInstance.Single), Browsable(False)>
        Public Property ContentTemplate As ITemplate

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            If ContentTemplate IsNot Nothing Then ContentTemplate.InstantiateIn(Me)
            MyBase.OnInit(e)
        End Sub
    End Class

End Namespace
