' Stand-in for the AjaxControlToolkit controls the pages declare. Extenders keep the settings the
' markup gives them and render nothing; TabContainer and TabPanel render their content;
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
        Public Property Mask As String
        Public Property MaskType As String
    End Class

    Public Class CalendarExtender
        Inherits ExtenderControlBase
        Public Property Format As String
        Public Property PopupButtonID As String
    End Class

    Public Class PopupControlExtender
        Inherits ExtenderControlBase
        Public Property PopupControlID As String
        Public Property Position As String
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

        Public Property ActiveTabIndex As Integer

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
        Public Property HeaderText As String

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateInstance(TemplateInstance.Single), Browsable(False)>
        Public Property ContentTemplate As ITemplate

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            If ContentTemplate IsNot Nothing Then ContentTemplate.InstantiateIn(Me)
            MyBase.OnInit(e)
        End Sub
    End Class

End Namespace
