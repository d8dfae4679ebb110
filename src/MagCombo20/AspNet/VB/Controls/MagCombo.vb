Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Security.Permissions
Imports System.Web

Namespace MagCombo20.AspNet.VB.Controls


    ''' <summary>
    ''' Renders a searchable combo box as a server control: a text box, a drop-down image, a hidden
    ''' close image and a set of hidden fields, all rebuilt as child controls each time the control
    ''' renders. The public properties only store values in private fields, which are read later by
    ''' vRenderControl. AddAttributesToRender clears the children and calls vRenderControl, so any
    ''' property set before rendering is reflected. vRenderControl builds one client-side call to
    ''' InitMagCombo, with the connection, SQL, field names, formats, headers and alignments for a
    ''' main column and five extra columns, and attaches it to the text box focus and the drop-down
    ''' image click. Hidden fields carry the popup width, the caller's event scripts, the Condicao
    ''' value, the current code and empty slots for the five extra texts.
    ''' </summary>
    <DefaultProperty("SQL")> _
    <ToolboxData("<{0}:MagCombo runat=""server""> </{0}:MagCombo>")> _
    <ParseChildren(True, "Text")> _
    <AspNetHostingPermission(SecurityAction.Demand, Level:=AspNetHostingPermissionLevel.Minimal), _
        AspNetHostingPermission(SecurityAction.InheritanceDemand, Level:=AspNetHostingPermissionLevel.Minimal)> _
    Public Class MagCombo
        Inherits System.Web.UI.WebControls.WebControl

        ''' <summary>
        ''' Width in pixels; vRenderControl derives the text area from it, so the default of 200
        ''' gives a 182px wrapper and a 184px text box.
        ''' </summary>
        Dim _vWidth As Integer = 200
        Dim _vHeight As Integer = 16
        ''' <summary>
        ''' Zero means no separate popup width; the _ComboWidth hidden field then falls back to
        ''' _vWidth.
        ''' </summary>
        Dim _vWidthCombo As Integer = 0
        ''' <summary>
        ''' Written unquoted as the second argument of the InitMagCombo call.
        ''' </summary>
        Dim _vQtdReg As Integer = 0
        Dim _vSQL As String = ""
        Dim _vCampoTexto As String = ""
        Dim _vCampoCodigo As String = ""
        Dim _vCampoTexto1 As String = ""
        Dim _vCampoTexto2 As String = ""
        Dim _vCampoTexto3 As String = ""
        Dim _vCampoTexto4 As String = ""
        Dim _vCampoTexto5 As String = ""
        Dim _vCondicao As String = ""
        Dim _vWidth1 As Integer = 0
        Dim _vWidth2 As Integer = 0
        Dim _vWidth3 As Integer = 0
        Dim _vWidth4 As Integer = 0
        Dim _vWidth5 As Integer = 0
        ''' <summary>
        ''' Zero means MaxLength is left unset on the text box.
        ''' </summary>
        Dim _vMaxLength As Integer = 0
        Dim _vFormat As String = ""
        Dim _vFormat1 As String = ""
        Dim _vFormat2 As String = ""
        Dim _vFormat3 As String = ""
        Dim _vFormat4 As String = ""
        Dim _vFormat5 As String = ""
        Dim _vHeader As String = ""
        Dim _vHeader1 As String = ""
        Dim _vHeader2 As String = ""
        Dim _vHeader3 As String = ""
        Dim _vHeader4 As String = ""
        Dim _vHeader5 As String = ""
        Dim _vAlign1 As HorizontalAlign = HorizontalAlign.NotSet
        Dim _vAlign2 As HorizontalAlign = HorizontalAlign.NotSet
        Dim _vAlign3 As HorizontalAlign = HorizontalAlign.NotSet
        Dim _vAlign4 As HorizontalAlign = HorizontalAlign.NotSet
        Dim _vAlign5 As HorizontalAlign = HorizontalAlign.NotSet
        ''' <summary>
        ''' Written to the script as the bare literal true or false, not as a quoted string.
        ''' </summary>
        Dim _vNoMatch As Boolean = True
        Dim _vOnChange As String = ""
        Dim _vOnFocus As String = ""
        Dim _vOnBlur As String = ""
        Dim _vOnClick As String = ""
        Dim _vOnKeyDown As String = ""
        Dim _vText As String = ""
        ''' <summary>
        ''' Typed as Object and written unchanged into the _txtCodigo hidden field.
        ''' </summary>
        Dim _vValue As Object = ""
        ''' <summary>
        ''' An empty value hides the drop-down image and sets the _txtFlagDisableSearch field to
        ''' "1".
        ''' </summary>
        Dim _vConnection As String = ""
        ''' <summary>
        ''' Exposed through the Lock property; when set, the text box is read-only and the drop-down
        ''' image is disabled.
        ''' </summary>
        Dim _vReadOnly As Boolean = False
        Dim _vpadding_left As String = ""
        Dim _vpadding_top As String = ""
        ''' <summary>
        ''' Sent to the client as "1" or "0" in the _DisableCursor hidden field.
        ''' </summary>
        Dim _vDisableCursor As Boolean = False

        ''' <summary>
        ''' Builds the whole child tree on each call and expects Controls to be empty beforehand,
        ''' which AddAttributesToRender ensures by clearing it first.
        ''' </summary>
        Public Sub vRenderControl()

            Dim vScript As String = ""
            vScript = ""
            ' InitMagCombo takes positional arguments, so the order of the appends below fixes
            ' which value each parameter receives. ClientID, not ID, is placed in the first
            ' argument.
            vScript += "InitMagCombo('" & Me.ClientID & "',"
            ' Trim turns the integer into its string form, so a QtdReg of 10 is written as 10 with
            ' no quotes.
            vScript += Trim(_vQtdReg) & ", "
            ' Connection, SQL and every field name pass through Crypt with gWordCrypt before they
            ' are placed in single quotes.
            vScript += "'" & Crypt(_vConnection, gWordCrypt) & "', "
            vScript += "'" & Crypt(_vSQL, gWordCrypt) & "', "
            vScript += "'" & Crypt(_vCampoTexto, gWordCrypt) & "', "
            vScript += "'" & Crypt(_vCampoCodigo, gWordCrypt) & "', "
            ' IIf gives the string "true" or "false", so NoMatch reaches the script as a boolean
            ' literal.
            vScript += "" & IIf(_vNoMatch, "true", "false") & ", "
            vScript += Trim(_vWidthCombo) & ", "
            ' Backslashes are doubled before quotes are escaped. Doing it the other way round
            ' would double the backslash just added, so a'b would turn into a\\'b instead of a\'b.
            ' Format and Header are not passed through Crypt.
            vScript += "'" & Trim(_vFormat).Replace("\", "\\").Replace("'", "\'") & "', "
            vScript += "'" & Trim(_vHeader).Replace("\", "\\").Replace("'", "\'") & "', "
            vScript += "'" & Crypt(_vCampoTexto1, gWordCrypt) & "', "
            ' Each extra column adds five arguments in the same order: field, width, format,
            ' header, alignment.
            vScript += Trim(_vWidth1) & ", "
            vScript += "'" & Trim(_vFormat1).Replace("\", "\\").Replace("'", "\'") & "', "
            vScript += "'" & Trim(_vHeader1).Replace("\", "\\").Replace("'", "\'") & "', "
            ' The alignment goes in without quotes, unlike the strings around it.
            vScript += "" & Trim(_vAlign1) & ", "
            vScript += "'" & Crypt(_vCampoTexto2, gWordCrypt) & "', "
            vScript += Trim(_vWidth2) & ", "
            vScript += "'" & Trim(_vFormat2).Replace("\", "\\").Replace("'", "\'") & "', "
            vScript += "'" & Trim(_vHeader2).Replace("\", "\\").Replace("'", "\'") & "', "
            vScript += "" & Trim(_vAlign2) & ", "
            vScript += "'" & Crypt(_vCampoTexto3, gWordCrypt) & "', "
            vScript += Trim(_vWidth3) & ", "
            vScript += "'" & Trim(_vFormat3).Replace("\", "\\").Replace("'", "\'") & "', "
            vScript += "'" & Trim(_vHeader3).Replace("\", "\\").Replace("'", "\'") & "', "
            vScript += "" & Trim(_vAlign3) & ", "
            vScript += "'" & Crypt(_vCampoTexto4, gWordCrypt) & "', "
            vScript += Trim(_vWidth4) & ", "
            vScript += "'" & Trim(_vFormat4).Replace("\", "\\").Replace("'", "\'") & "', "
            vScript += "'" & Trim(_vHeader4).Replace("\", "\\").Replace("'", "\'") & "', "
            vScript += "" & Trim(_vAlign4) & ", "
            vScript += "'" & Crypt(_vCampoTexto5, gWordCrypt) & "', "
            vScript += Trim(_vWidth5) & ", "
            vScript += "'" & Trim(_vFormat5).Replace("\", "\\").Replace("'", "\'") & "', "
            vScript += "'" & Trim(_vHeader5).Replace("\", "\\").Replace("'", "\'") & "', "
            ' The last argument has no trailing comma, so the argument list closes cleanly before
            ' ");".
            vScript += "" & Trim(_vAlign5) & " "
            vScript += ");"

            '-- DIV PRINCIPAL
            Dim divmain As New System.Web.UI.HtmlControls.HtmlGenericControl
            ' The outer DIV carries the cssMagCombo class and holds the text area and the command
            ' area.
            divmain.TagName = "DIV"
            ' Every child ID is the control's ID plus a suffix, so two MagCombo controls with
            ' different IDs do not clash.
            divmain.ID = Me.ID & "_divmain"
            divmain.Attributes.Add("class", "cssMagCombo")

            '-- DIV DO TEXTO DE BUSCA
            Dim divtxt As New System.Web.UI.HtmlControls.HtmlGenericControl
            divtxt.TagName = "DIV"
            divtxt.ID = Me.ID & "_divtxt"
            ' Floats left so that the command DIV, which also floats left, sits beside it on the
            ' same line.
            divtxt.Style.Add("float", "left")
            ' Leaves 18px of the total width for the 17px command DIV. With Width 200 this wrapper
            ' is 182px.
            divtxt.Style.Add("width", Trim(_vWidth - 18) & "px")

            '-- TEXTBOX DE BUSCA
            Dim txtTexto As New System.Web.UI.WebControls.TextBox
            txtTexto.ID = Me.ID & "_txtTexto"
            ' Browser autocomplete is turned off so its suggestions do not cover the control's own
            ' list.
            txtTexto.AutoCompleteType = System.Web.UI.WebControls.AutoCompleteType.Disabled
            txtTexto.Height = Unit.Pixel(_vHeight)
            ' Subtracts 16 rather than 18, so with Width 200 the box is 184px inside a 182px
            ' wrapper.
            txtTexto.Width = Unit.Pixel(_vWidth - 16)
            If _vMaxLength <> 0 Then : txtTexto.MaxLength = _vMaxLength : End If

            ' Locked mode sets the readOnly attribute and also cancels every key press through
            ' onkeypress returning false.
            If _vReadOnly = True Then
                txtTexto.Attributes.Add("readOnly", "readonly")
                txtTexto.CssClass = "TextBoxReadOnly"
                txtTexto.Attributes.Add("onkeypress", "return false;")
            Else
                txtTexto.CssClass = "TextBox"
                txtTexto.Attributes.Add("onkeypress", "return txtTexto_onkeypress(event);")
            End If

            txtTexto.Text = _vText
            ' Marks the input with a custom MagCombo="1" attribute.
            txtTexto.Attributes.Add("MagCombo", "1")
            ' Runs the InitMagCombo call on every focus, then selects the existing text, then runs
            ' the caller's onFocus script.
            txtTexto.Attributes.Add("onFocus", vScript & "this.select();" & _vOnFocus)
            txtTexto.Attributes.Add("onClick", _vOnClick)
            ' The caller's onKeyDown script is joined directly in front of the built-in handler,
            ' so it must end with a statement separator.
            txtTexto.Attributes.Add("onkeydown", _vOnKeyDown & "return txtTexto_keydown(event);")

            ' Padding values are used as given, so they should include a CSS unit such as 4px.
            If _vpadding_left <> "" Then : txtTexto.Style.Add("padding-left", _vpadding_left) : End If
            If _vpadding_top <> "" Then : txtTexto.Style.Add("padding-top", _vpadding_top) : End If

            divtxt.Controls.Add(txtTexto)
            divmain.Controls.Add(divtxt)

            '-- DIV do Comando
            Dim divcmd As New System.Web.UI.HtmlControls.HtmlGenericControl
            divcmd.TagName = "DIV"
            divcmd.ID = Me.ID & "_divcmd"
            divcmd.Style.Add("float", "left")
            ' A fixed 18px by 17px box for the arrow images, independent of Height.
            divcmd.Style.Add("height", "18px")
            divcmd.Style.Add("width", "17px")

            '-- IMAGEM SETA-BAIXO
            Dim btnlista As New System.Web.UI.HtmlControls.HtmlImage
            btnlista.ID = Me.ID & "_btnlista"
            ' With no connection the arrow is hidden and gets no Src, so it does nothing visible.
            If _vConnection = "" Then
                btnlista.Style.Add("display", "none")
            Else
                If _vReadOnly = True Then
                    ' Locked mode shows the disabled arrow with a default cursor and sets Disabled
                    ' on the image.
                    btnlista.Src = "../img/btn/ScrollDisable.png"
                    btnlista.Style.Add("cursor", "default")
                    btnlista.Disabled = True
                Else
                    btnlista.Src = "../img/btn/ScrollDown.png"
                    btnlista.Style.Add("cursor", "pointer")
                End If
            End If
            btnlista.Alt = "Pesquisa"
            ' Hover, press and click handlers are attached only when not locked. They are still
            ' attached when the arrow is hidden for lack of a connection.
            If _vReadOnly = False Then
            btnlista.Attributes.Add("onmouseover", "this.src='../img/btn/ScrollDown_sel.png'")
            btnlista.Attributes.Add("onmouseout", "this.src='../img/btn/ScrollDown.png'")
            btnlista.Attributes.Add("onmousedown", "this.src='../img/btn/ScrollDown_click.png'")
            btnlista.Attributes.Add("onmouseup", "this.src='../img/btn/ScrollDown_sel.png'")
            ' Runs the InitMagCombo call and the caller's onFocus script before ShowMagCombo, so
            ' the popup opens with this control's settings.
            btnlista.Attributes.Add("onclick", vScript & _vOnFocus & ";ShowMagCombo();")
            End If
            ' The caller's onBlur script is attached to the arrow whether or not it is locked.
            btnlista.Attributes.Add("onBlur", _vOnBlur)
            divcmd.Controls.Add(btnlista)

            ' Second arrow image, hidden at first, whose click calls btnfecha_onclick. It uses the
            ' same image set and hover handlers as the open arrow.
            Dim btnfecha As New System.Web.UI.HtmlControls.HtmlImage
            btnfecha.ID = Me.ID & "_btnfecha"
            btnfecha.Src = "../img/btn/ScrollDown.png"
            btnfecha.Alt = "Pesquisa"
            btnfecha.Style.Add("cursor", "pointer")
            btnfecha.Style.Add("display", "none")
            btnfecha.Attributes.Add("onmouseover", "this.src='../img/btn/ScrollDown_sel.png'")
            btnfecha.Attributes.Add("onmouseout", "this.src='../img/btn/ScrollDown.png'")
            btnfecha.Attributes.Add("onmousedown", "this.src='../img/btn/ScrollDown_click.png'")
            btnfecha.Attributes.Add("onmouseup", "this.src='../img/btn/ScrollDown_sel.png'")
            btnfecha.Attributes.Add("onclick", "btnfecha_onclick();")
            divcmd.Controls.Add(btnfecha)

            'Outro elementos do Controle
            divmain.Controls.Add(divcmd)
            ' The visible part is added before the hidden fields, so the hidden inputs are
            ' rendered after the outer DIV.
            Me.Controls.Add(divmain)

            'hidden
            Dim hidden As System.Web.UI.WebControls.HiddenField
            hidden = New System.Web.UI.WebControls.HiddenField
            ' Holds the popup width: WidthCombo when it is non-zero, otherwise Width. With
            ' WidthCombo 0 and Width 200 the value is 200.
            hidden.ID = Me.ID & "_ComboWidth"
            If _vWidthCombo <> 0 Then
                hidden.Value = _vWidthCombo
            Else
                hidden.Value = _vWidth
            End If
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_DisableCursor"
            ' IIf gives 1 or 0, and the field stores it as the string "1" or "0".
            hidden.Value = IIf(_vDisableCursor, 1, 0)
            Me.Controls.Add(hidden)

            ' The caller's event scripts are also copied into hidden fields, one field per event,
            ' so they are available as form values on the client.
            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtOnChange"
            hidden.Value = _vOnChange
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtOnFocus"
            hidden.Value = _vOnFocus
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtOnBlur"
            hidden.Value = _vOnBlur
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtOnClick"
            hidden.Value = _vOnClick
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtOnKeyDown"
            hidden.Value = _vOnKeyDown
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtCondicao"
            ' Condicao passes through Crypt with gWordCrypt, like the SQL and field names in the
            ' script.
            hidden.Value = Crypt(_vCondicao, gWordCrypt)
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            ' Rendered empty.
            hidden.ID = Me.ID & "_SQLAlt"
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtCodigo"
            ' Carries the current code value next to the visible Text.
            hidden.Value = _vValue
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtFlagDisableSearch"
            ' Set to "1" only when there is no connection; otherwise it stays empty.
            If _vConnection = "" Then
                hidden.Value = "1"
            End If
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            ' Empty slots, one for each extra column, from _txtTexto1 to _txtTexto5.
            hidden.ID = Me.ID & "_txtTexto1"
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtTexto2"
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtTexto3"
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtTexto4"
            Me.Controls.Add(hidden)

            hidden = New System.Web.UI.WebControls.HiddenField
            hidden.ID = Me.ID & "_txtTexto5"
            Me.Controls.Add(hidden)

        End Sub

        ''' <summary>
        ''' Exposed as Unit, but only the number is stored.
        ''' </summary>
        <Bindable(True), Localizable(True), _
            Category("Appearance"), PersistenceMode(PersistenceMode.InnerDefaultProperty), _
            DefaultValue("200"), Description("Comprimento do Controle")> _
        Public Overrides Property Width() As Unit
            Get
                ' Returned through the implicit Integer-to-Unit conversion, so the getter always
                ' reports pixels.
                Return _vWidth
            End Get
            Set(ByVal Value As Unit)
                ' Keeps Value.Value only and drops the unit type, so 50% is stored as 50 and
                ' rendered as 50px.
                _vWidth = Value.Value
            End Set
        End Property

        ''' <summary>
        ''' Works like Width: the setter keeps only the number, and the getter returns it as pixels.
        ''' </summary>
        Public Overrides Property Height() As Unit
            Get
                Return _vHeight
            End Get
            Set(ByVal Value As Unit)
                ' The stored number becomes the text box height through Unit.Pixel in
                ' vRenderControl.
                _vHeight = Value.Value
            End Set
        End Property

        Public Property MaxLength() As Integer
            Get
                Return _vMaxLength
            End Get
            Set(ByVal Value As Integer)
                _vMaxLength = Value
            End Set
        End Property

        ''' <summary>
        ''' Popup width in pixels. Zero makes the _ComboWidth field use Width instead.
        ''' </summary>
        Public Property WidthCombo() As Integer
            Get
                Return _vWidthCombo
            End Get
            Set(ByVal Value As Integer)
                _vWidthCombo = Value
            End Set
        End Property

        ''' <summary>
        ''' Width1 to Width5 are written unquoted as the width argument of each extra column.
        ''' </summary>
        Public Property Width1() As Integer
            Get
                Return _vWidth1
            End Get
            Set(ByVal Value As Integer)
                _vWidth1 = Value
            End Set
        End Property

        Public Property Width2() As Integer
            Get
                Return _vWidth2
            End Get

            Set(ByVal Value As Integer)
                _vWidth2 = Value
            End Set
        End Property

        Public Property Width3() As Integer
            Get
                Return _vWidth3
            End Get

            Set(ByVal Value As Integer)
                _vWidth3 = Value
            End Set
        End Property

        Public Property Width4() As Integer
            Get
                Return _vWidth4
            End Get

            Set(ByVal Value As Integer)
                _vWidth4 = Value
            End Set
        End Property

        Public Property Width5() As Integer
            Get
                Return _vWidth5
            End Get

            Set(ByVal Value As Integer)
                _vWidth5 = Value
            End Set
        End Property

        ''' <summary>
        ''' Row count, written as the second InitMagCombo argument.
        ''' </summary>
        Public Overridable Property QtdReg() As Integer
            Get
                Return _vQtdReg
            End Get
            Set(ByVal Value As Integer)
                _vQtdReg = Value
            End Set
        End Property

        ''' <summary>
        ''' Besides going into the script through Crypt, an empty value hides the arrow and sets the
        ''' disable-search flag.
        ''' </summary>
        Public Overridable Property Connection() As String
            Get
                Return _vConnection
            End Get
            Set(ByVal Value As String)
                _vConnection = Value
            End Set
        End Property

        ''' <summary>
        ''' Passed through Crypt into the script's fourth argument. This is the control's default
        ''' property.
        ''' </summary>
        Public Overridable Property SQL() As String
            Get
                Return _vSQL
            End Get
            Set(ByVal Value As String)
                _vSQL = Value
            End Set
        End Property

        ''' <summary>
        ''' CampoTexto and CampoCodigo go into the script through Crypt, right after the SQL.
        ''' </summary>
        Public Overridable Property CampoTexto() As String
            Get
                Return _vCampoTexto
            End Get
            Set(ByVal Value As String)
                _vCampoTexto = Value
            End Set
        End Property

        'Campo representado pelo controle
        Public Overridable Property CampoCodigo() As String
            Get
                Return _vCampoCodigo
            End Get
            Set(ByVal Value As String)
                _vCampoCodigo = Value
            End Set
        End Property

        ''' <summary>
        ''' CampoTexto1 to CampoTexto5 each open one extra column's group of five script arguments.
        ''' </summary>
        Public Overridable Property CampoTexto1() As String
            Get
                Return _vCampoTexto1
            End Get
            Set(ByVal Value As String)
                _vCampoTexto1 = Value
            End Set
        End Property

        Public Overridable Property CampoTexto2() As String
            Get
                Return _vCampoTexto2
            End Get
            Set(ByVal Value As String)
                _vCampoTexto2 = Value
            End Set
        End Property

        Public Overridable Property CampoTexto3() As String
            Get
                Return _vCampoTexto3
            End Get
            Set(ByVal Value As String)
                _vCampoTexto3 = Value
            End Set
        End Property

        Public Overridable Property CampoTexto4() As String
            Get
                Return _vCampoTexto4
            End Get
            Set(ByVal Value As String)
                _vCampoTexto4 = Value
            End Set
        End Property

        Public Overridable Property CampoTexto5() As String
            Get
                Return _vCampoTexto5
            End Get
            Set(ByVal Value As String)
                _vCampoTexto5 = Value
            End Set
        End Property

        ''' <summary>
        ''' Format1 to Format5 are escaped for single-quoted script strings, not passed through
        ''' Crypt.
        ''' </summary>
        Public Overridable Property Format1() As String
            Get
                Return _vFormat1
            End Get
            Set(ByVal Value As String)
                _vFormat1 = Value
            End Set
        End Property

        Public Overridable Property Format2() As String
            Get
                Return _vFormat2
            End Get
            Set(ByVal Value As String)
                _vFormat2 = Value
            End Set
        End Property

        Public Overridable Property Format3() As String
            Get
                Return _vFormat3
            End Get
            Set(ByVal Value As String)
                _vFormat3 = Value
            End Set
        End Property

        Public Overridable Property Format4() As String
            Get
                Return _vFormat4
            End Get
            Set(ByVal Value As String)
                _vFormat4 = Value
            End Set
        End Property

        Public Overridable Property Format5() As String
            Get
                Return _vFormat5
            End Get
            Set(ByVal Value As String)
                _vFormat5 = Value
            End Set
        End Property

        ''' <summary>
        ''' Main column header. Backslashes and single quotes are escaped before it goes into the
        ''' script.
        ''' </summary>
        Public Overridable Property Header() As String
            Get
                Return _vHeader
            End Get
            Set(ByVal Value As String)
                _vHeader = Value
            End Set
        End Property

        Public Overridable Property Header1() As String
            Get
                Return _vHeader1
            End Get
            Set(ByVal Value As String)
                _vHeader1 = Value
            End Set
        End Property

        Public Overridable Property Header2() As String
            Get
                Return _vHeader2
            End Get
            Set(ByVal Value As String)
                _vHeader2 = Value
            End Set
        End Property

        Public Overridable Property Header3() As String
            Get
                Return _vHeader3
            End Get
            Set(ByVal Value As String)
                _vHeader3 = Value
            End Set
        End Property

        Public Overridable Property Header4() As String
            Get
                Return _vHeader4
            End Get
            Set(ByVal Value As String)
                _vHeader4 = Value
            End Set
        End Property

        Public Overridable Property Header5() As String
            Get
                Return _vHeader5
            End Get
            Set(ByVal Value As String)
                _vHeader5 = Value
            End Set
        End Property

        ''' <summary>
        ''' Align1 to Align5 default to NotSet and are written unquoted.
        ''' </summary>
        Public Overridable Property Align1() As HorizontalAlign
            Get
                Return _vAlign1
            End Get
            Set(ByVal Value As HorizontalAlign)
                _vAlign1 = Value
            End Set
        End Property

        Public Overridable Property Align2() As HorizontalAlign
            Get
                Return _vAlign2
            End Get
            Set(ByVal Value As HorizontalAlign)
                _vAlign2 = Value
            End Set
        End Property

        Public Overridable Property Align3() As HorizontalAlign
            Get
                Return _vAlign3
            End Get
            Set(ByVal Value As HorizontalAlign)
                _vAlign3 = Value
            End Set
        End Property

        Public Overridable Property Align4() As HorizontalAlign
            Get
                Return _vAlign4
            End Get
            Set(ByVal Value As HorizontalAlign)
                _vAlign4 = Value
            End Set
        End Property

        Public Overridable Property Align5() As HorizontalAlign
            Get
                Return _vAlign5
            End Get
            Set(ByVal Value As HorizontalAlign)
                _vAlign5 = Value
            End Set
        End Property

        ''' <summary>
        ''' Reaches the client only through the _txtOnChange hidden field, not through an attribute
        ''' on the text box.
        ''' </summary>
        Public Overridable Property onChange() As String
            Get
                Return _vOnChange
            End Get
            Set(ByVal Value As String)
                _vOnChange = Value
            End Set
        End Property

        ''' <summary>
        ''' Used in three places: after select() in the text box onFocus, before ShowMagCombo in the
        ''' arrow click, and in the _txtOnFocus field.
        ''' </summary>
        Public Overridable Property onFocus() As String
            Get
                Return _vOnFocus
            End Get
            Set(ByVal Value As String)
                _vOnFocus = Value
            End Set
        End Property

        Public Overridable Property onBlur() As String
            Get
                Return _vOnBlur
            End Get
            Set(ByVal Value As String)
                _vOnBlur = Value
            End Set
        End Property

        Public Overridable Property onClick() As String
            Get
                Return _vOnClick
            End Get
            Set(ByVal Value As String)
                _vOnClick = Value
            End Set
        End Property

        ''' <summary>
        ''' Placed in front of the built-in keydown handler and also copied into the _txtOnKeyDown
        ''' field.
        ''' </summary>
        Public Overridable Property onKeyDown() As String
            Get
                Return _vOnKeyDown
            End Get
            Set(ByVal Value As String)
                _vOnKeyDown = Value
            End Set
        End Property

        ''' <summary>
        ''' Sent only through the _txtCondicao hidden field, after Crypt.
        ''' </summary>
        Public Overridable Property Condicao() As String
            Get
                Return _vCondicao
            End Get
            Set(ByVal Value As String)
                _vCondicao = Value
            End Set
        End Property

        Public Overridable Property NoMatch() As Boolean
            Get
                Return _vNoMatch
            End Get
            Set(ByVal Value As Boolean)
                _vNoMatch = Value
            End Set
        End Property

        ''' <summary>
        ''' Public name for _vReadOnly. It switches both the text box and the arrow into their
        ''' locked forms.
        ''' </summary>
        Public Overridable Property Lock() As Boolean
            Get
                Return _vReadOnly
            End Get
            Set(ByVal Value As Boolean)
                _vReadOnly = Value
            End Set
        End Property

        Public Overridable Property DisableCursor() As Boolean
            Get
                Return _vDisableCursor
            End Get
            Set(ByVal Value As Boolean)
                _vDisableCursor = Value
            End Set
        End Property

        ''' <summary>
        ''' A raw CSS value for padding-left. An empty string adds no style.
        ''' </summary>
        Public Property padding_left() As String
            Get
                Return _vpadding_left
            End Get
            Set(ByVal Value As String)
                _vpadding_left = Value
            End Set
        End Property

        Public Property padding_top() As String
            Get
                Return _vpadding_top
            End Get
            Set(ByVal Value As String)
                _vpadding_top = Value
            End Set
        End Property

        'Texto apresentado dentro do container/span/etc.
        <Category("Appearance"), Bindable(True), DefaultValue(""), PersistenceMode(PersistenceMode.InnerDefaultProperty), Localizable(True), _
        Description("The text to display.")> _
        Public Overridable Property Text() As String
            Get
                Return _vText
            End Get
            Set(ByVal Value As String)
                _vText = Value
            End Set
        End Property

        'Valor do campo
        Public Overridable Property Value() As Object
            Get
                Return _vValue
            End Get
            Set(ByVal Value As Object)
                _vValue = Value
            End Set
        End Property


        '-- OnInit | Inicialização
        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            ' No setup is done here, because the children are built at render time.
            MyBase.OnInit(e)
        End Sub


        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            ' The base class writes the standard attributes first. This runs during
            ' RenderBeginTag, before RenderContents renders the children added below.
            MyBase.AddAttributesToRender(writer)
            ' Clearing first keeps a repeated render from adding a second copy of every child,
            ' since vRenderControl always appends.
            MyBase.Controls.Clear()
            ' The children are created only at this point, so they do not exist earlier in the
            ' request.
            vRenderControl()
        End Sub

    End Class

End Namespace
