' Renders an anchor whose href is "mailto:" plus the Email property and whose inner text is the
' HTML-encoded Text property. When Text is empty, the link falls back to showing the address. Both
' properties keep their values in ViewState and read back as an empty string when unset, so
' neither getter returns Nothing. An empty class of the same name also sits in the global
' namespace, separate from the control.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel

#Region "Namespace"
Public Class MailLink

End Class
#End Region

Namespace Samples.AspNet.VB.Controls

    ' Simple MailLink server control.
    <AspNetHostingPermission(Security.Permissions.SecurityAction.Demand, Level:=AspNetHostingPermissionLevel.Minimal), AspNetHostingPermission(Security.Permissions.SecurityAction.InheritanceDemand, Level:=AspNetHostingPermissionLevel.Minimal), ToolboxData("<{0}:MailLink runat=""server""> </{0}:MailLink>"), DefaultProperty("Email"), ParseChildren(True, "Text")> Public Class MailLink
        Inherits WebControl

        Public Sub New()
        End Sub

        ' Email address.
        <Bindable(True), Category("Appearance"), DefaultValue(""), Description("The e-mail address.")> Public Overridable Property Email() As String
            Get
                ' CStr of a missing ViewState entry yields Nothing, so the getter maps that to
                ' String.Empty; an unset Email renders as href="mailto:".
                Dim s As String = CStr(ViewState("Email"))
                If s Is Nothing Then
                    s = String.Empty
                End If
                Return s
            End Get

            Set(ByVal value As String)
                ViewState("Email") = value
            End Set
        End Property

        ' Text.
        <Bindable(True), Category("Appearance"), DefaultValue(""), Localizable(True), PersistenceMode(PersistenceMode.InnerDefaultProperty), Description("The text to display on the link.")> Public Overridable Property Text() As String
            Get
                Dim s As String = CStr(ViewState("Text"))
                If s Is Nothing Then
                    s = String.Empty
                End If
                Return s
            End Get

            Set(ByVal value As String)
                ViewState("Text") = value
            End Set
        End Property

        ' Use an HTML Anchor tag.
        Protected Overrides ReadOnly Property TagKey() As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.A
            End Get
        End Property

        ' Add the mailto: anchor.
        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddAttribute(HtmlTextWriterAttribute.Href, "mailto:" & Me.Email)
        End Sub

        ' If the Text property has not been set, use the Email value.
        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            ' The fallback goes through the Text setter, so the address is written into ViewState
            ' as Text, and afterwards Text no longer reads as empty. WriteEncodedText then escapes
            ' it, so an ampersand in the address appears as &amp;.
            If Text = String.Empty Then
                Text = Email
            End If
            writer.WriteEncodedText(Text)
        End Sub

    End Class
End Namespace
