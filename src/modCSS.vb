''' <summary>
''' Turns a space-separated list of style names into inline CSS declarations on a Web Forms table
''' cell, so the cell carries its look in its own style attribute and does not rely on a stylesheet
''' class. One routine pulls a word at a time from the list through modDB.gFunPegaPalDelimitado,
''' matches it against a fixed chain of names, and adds that name's CSS properties to the cell's
''' Style collection. Words are applied left to right, so when two names set the same property, the
''' later word's value is the one left on the cell. A name that is not in the chain adds nothing.
''' </summary>
Module modCSS
    ''' <summary>
    ''' Only vCel's inline Style collection is changed. Properties already on the cell that none of
    ''' the listed words touch are kept, because nothing here removes or clears entries.
    ''' </summary>
    Public Sub mSubClass(ByRef vCel As System.Web.UI.WebControls.TableCell, ByVal vClass As String)

        ' Works on a local copy, so vClass itself stays as passed. The helper is handed vClasses
        ' on every call, and the loop's progress depends on what each call returns for it.
        Dim vClasses As String = vClass
        ' Priming read: the first word is fetched before the loop so the Do While test can stop at
        ' once. If this call returns an empty string, the loop body never runs and the cell gets
        ' no style.
        Dim vClass1 As String = modDB.gFunPegaPalDelimitado(vClasses, " ")

        ' Each pass handles one word and fetches the next at the bottom, and only one branch can
        ' match per word. To combine blocks, callers list several words; for example,
        ' "tblPnlCntLn1 tblPnlCntVerde" first adds the bordered right-aligned text and then a
        ' #DDFFDD background.
        Do While vClass1 <> ""
            '' *** classes oriundas da reserva
            If vClass1 = "tblDetCab" Then
                ' The four-value border-color runs top, right, bottom, left. The lighter #DBD6B7
                ' on top and left against the darker #BDB377 on right and bottom gives a raised
                ' edge, and the padding is likewise 4px top and bottom, 2px right and left.
                vCel.Style.Add("padding", "4px 2px 4px 2px")
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#DBD6B7 #BDB377 #BDB377 #DBD6B7")
                vCel.Style.Add("font-size", "11px")
                vCel.Style.Add("color", "#333333")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("text-align", "center")
                vCel.Style.Add("background-color", "#D4D4AB")
            ElseIf vClass1 = "tbCenter" Then
                ' Sets only alignment, so it is meant to be combined with other words. "tbCenter
                ' tbRight" ends right-aligned, because tbRight's text-align is added second and
                ' replaces center.
                vCel.Style.Add("text-align", "center")
                '' *** mightsart
            ElseIf vClass1 = "trMesTotal" Then
                ' The four-value border-style draws double lines at top and bottom and none at
                ' left and right, so the 1px width and #333333 colour show only on those two
                ' edges.
                vCel.Style.Add("font-size", "11px")
                vCel.Style.Add("color", "#0000FF")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("text-align", "right")
                vCel.Style.Add("padding-right", "2px")
                vCel.Style.Add("border-style", "double none double none")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#333333")
            ElseIf vClass1 = "lblTotal" Then
                ' lblTotal and lblTotal01 add the same four properties in separate branches, so
                ' editing one does not change the other. Only the right border is set.
                vCel.Style.Add("padding-right", "4px")
                vCel.Style.Add("border-right-style", "solid")
                vCel.Style.Add("border-right-width", "1px")
                vCel.Style.Add("border-right-color", "#BDB377")
            ElseIf vClass1 = "lblTitulo" Then
                ' Sets alignment, left padding, size, colour and vertical padding but no font
                ' weight, so weight comes from whatever else applies to the cell.
                vCel.Style.Add("text-align", "left")
                vCel.Style.Add("padding-left", "8px")
                vCel.Style.Add("font-size", "14px")
                vCel.Style.Add("color", "#303018")
                vCel.Style.Add("padding-top", "3px")
                vCel.Style.Add("padding-bottom", "3px")
            ElseIf vClass1 = "SayTotal" Then
                ' Changes only the text colour. SayTotalGer below adds the same colour plus a
                ' background and a solid left divider.
                vCel.Style.Add("color", "#333333")
            ElseIf vClass1 = "SayTotalGer" Then
                ' Produces exactly the same properties as SayTotalGer01 further down; the two are
                ' kept as separate branches.
                vCel.Style.Add("color", "#333333")
                vCel.Style.Add("background-color", "#D4D4AB")
                vCel.Style.Add("border-left-style", "solid")
                vCel.Style.Add("border-left-width", "1px")
                vCel.Style.Add("border-left-color", "#BDB377")
                '' *** mightsart nível 01
            ElseIf vClass1 = "trMesRow" Then
                ' Matches trMesTotal's size, colour, right alignment and 2px right padding but
                ' uses normal weight and no borders, so month rows and the total line share the
                ' same right edge.
                vCel.Style.Add("font-size", "11px")
                vCel.Style.Add("color", "#0000FF")
                vCel.Style.Add("font-weight", "normal")
                vCel.Style.Add("text-align", "right")
                vCel.Style.Add("padding-right", "2px")
            ElseIf vClass1 = "lblTotal01" Then
                ' Same four properties as lblTotal above.
                vCel.Style.Add("padding-right", "4px")
                vCel.Style.Add("border-right-style", "solid")
                vCel.Style.Add("border-right-width", "1px")
                vCel.Style.Add("border-right-color", "#BDB377")
            ElseIf vClass1 = "lblTotal01L" Then
                ' The 4px right padding stays alongside left alignment and an 8px left padding, so
                ' text starts 8px in from the left and 4px is still kept clear on the right.
                vCel.Style.Add("padding-right", "4px")
                vCel.Style.Add("text-align", "left")
                vCel.Style.Add("padding-left", "8px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
            ElseIf vClass1 = "SayTotal01" Then
                ' A lighter fill than the #D4D4AB used by the SayTotalGer variants, with no
                ' border.
                vCel.Style.Add("color", "#333333")
                vCel.Style.Add("background-color", "#E3E3CA")
            ElseIf vClass1 = "SayTotal01S" Then
                ' Uses a dotted left divider instead of the solid one used by SayTotalGer01, on a
                ' near-white #FAFAF5 fill with 12px text.
                vCel.Style.Add("color", "#333333")
                vCel.Style.Add("background-color", "#FAFAF5")
                vCel.Style.Add("border-left-style", "dotted")
                vCel.Style.Add("border-left-width", "1px")
                vCel.Style.Add("border-left-color", "#BDB377")
                vCel.Style.Add("padding-right", "3px")
                vCel.Style.Add("font-size", "12px")
            ElseIf vClass1 = "SayTotalGer01" Then
                ' Identical to SayTotalGer.
                vCel.Style.Add("color", "#333333")
                vCel.Style.Add("background-color", "#D4D4AB")
                vCel.Style.Add("border-left-style", "solid")
                vCel.Style.Add("border-left-width", "1px")
                vCel.Style.Add("border-left-color", "#BDB377")
            ElseIf vClass1 = "SayTotalGer01S" Then
                ' SayTotalGer01's properties plus 12px bold text.
                vCel.Style.Add("color", "#333333")
                vCel.Style.Add("background-color", "#D4D4AB")
                vCel.Style.Add("border-left-style", "solid")
                vCel.Style.Add("border-left-width", "1px")
                vCel.Style.Add("border-left-color", "#BDB377")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("font-weight", "bold")
                '' *** diversos calantes
            ElseIf vClass1 = "SayErro" Then
                ' Only colours are set, so it can follow a layout word such as tbRight without
                ' disturbing alignment or padding.
                vCel.Style.Add("background-color", "#FFFFCC")
                vCel.Style.Add("color", "#FF0000")
                '' *** diversos calantes
            ElseIf vClass1 = "tbRight" Then
                ' Right alignment keeps 2px clear of the right edge, the same gap used by trMesRow
                ' and trMesTotal.
                vCel.Style.Add("text-align", "right")
                vCel.Style.Add("padding-right", "2px")
            ElseIf vClass1 = "tbDiv" Then
                ' The four-value border-style gives top none, right solid, bottom none, left
                ' solid. The two side colours then shade the visible edges differently: darker
                ' #8F8545 on the left and lighter #DBD6B7 on the right.
                vCel.Style.Add("border-style", "none solid none solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-left-color", "#8F8545")
                vCel.Style.Add("border-right-color", "#DBD6B7")
                '' *** grid detalhes tblDetCol_
            ElseIf vClass1 = "tblDetCol_0" Then
                ' Each tblDetCol level pairs a plain name with an _tbTot name that keeps the same
                ' borders, padding, size and weight and changes only the text or background
                ' colour. Here the total switches to black text on the darker #C4BFAA.
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#EEEDE8 #7B723C #7B723C #EEEDE8")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#333333")
                vCel.Style.Add("background-color", "#CCC9B7")
            ElseIf vClass1 = "tblDetCol_0_tbTot" Then
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#EEEDE8 #7B723C #7B723C #EEEDE8")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#000000")
                vCel.Style.Add("background-color", "#C4BFAA")
                '' *** grid detalhes tblDetCol_0A
            ElseIf vClass1 = "tblDetCol_0A" Then
                ' In this pair only the text colour differs, #333333 for the plain cell and
                ' #000000 for the total; the #DFDDD2 background is shared.
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#EEEDE8 #7B723C #7B723C #EEEDE8")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#333333")
                vCel.Style.Add("background-color", "#DFDDD2")
            ElseIf vClass1 = "tblDetCol_0A_tbTot" Then
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#EEEDE8 #7B723C #7B723C #EEEDE8")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#000000")
                vCel.Style.Add("background-color", "#DFDDD2")
                '' *** grid detalhes tblDetCol_1
            ElseIf vClass1 = "tblDetCol_1" Then
                ' White bold text on dark #002060, with a light top and left edge and black right
                ' and bottom edges. The total variant below only darkens the background to
                ' #001542.
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#9BBCFF #000000 #000000 #9BBCFF")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#FFFFFF")
                vCel.Style.Add("background-color", "#002060")
            ElseIf vClass1 = "tblDetCol_1_tbTot" Then
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#9BBCFF #000000 #000000 #9BBCFF")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#FFFFFF")
                vCel.Style.Add("background-color", "#001542")
            ElseIf vClass1 = "tblDetCol_1A_tbTot" Then
                ' Adds exactly what tblDetCol_1_tbTot adds. There is no plain tblDetCol_1A branch,
                ' so that word on its own adds nothing.
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#9BBCFF #000000 #000000 #9BBCFF")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#FFFFFF")
                vCel.Style.Add("background-color", "#001542")
                '' *** grid detalhes tblDetCol_2
            ElseIf vClass1 = "tblDetCol_2" Then
                ' Black text on mid blue #8DB4E2. The total variant darkens the background to
                ' #74A3DC, and both use white top and left edges with #24548E right and bottom
                ' edges.
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#FFFFFF #24548E #24548E #FFFFFF")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#000000")
                vCel.Style.Add("background-color", "#8DB4E2")
            ElseIf vClass1 = "tblDetCol_2_tbTot" Then
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#FFFFFF #24548E #24548E #FFFFFF")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#000000")
                vCel.Style.Add("background-color", "#74A3DC")
            ElseIf vClass1 = "tblDetCol_2A" Then
                ' A lighter level using the same borders as tblDetCol_2, with #333333 text on
                ' #DCE6F1. Its total variant shifts the background to #CDDBEB.
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#FFFFFF #24548E #24548E #FFFFFF")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#333333")
                vCel.Style.Add("background-color", "#DCE6F1")
            ElseIf vClass1 = "tblDetCol_2A_tbTot" Then
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#FFFFFF #24548E #24548E #FFFFFF")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#333333")
                vCel.Style.Add("background-color", "#CDDBEB")
                '' *** grid detalhes tblDetCol_3
            ElseIf vClass1 = "tblDetCol_3" Then
                ' Blue #00469B text on a very light background. The total variant changes only the
                ' background, from #EDF2F8 to #E2EAF3.
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#FFFFFF #24548E #24548E #FFFFFF")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#00469B")
                vCel.Style.Add("background-color", "#EDF2F8")
            ElseIf vClass1 = "tblDetCol_3_tbTot" Then
                vCel.Style.Add("border-style", "solid")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#FFFFFF #24548E #24548E #FFFFFF")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#00469B")
                vCel.Style.Add("background-color", "#E2EAF3")
                '' *** grid detalhes tblDetCol_4
            ElseIf vClass1 = "tblDetCol_4" Then
                ' Border-style "dotted dotted solid dotted" makes only the bottom edge solid, in
                ' the lighter #A7C5E9. The _tbTot variant below uses dotted on all four sides with
                ' the same colours, and neither sets a background, so a colour word can supply
                ' one.
                vCel.Style.Add("border-style", "dotted dotted solid dotted")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#548DD3 #548DD3 #A7C5E9 #548DD3")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "normal")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#00469B")
            ElseIf vClass1 = "tblDetCol_4_tbTot" Then
                vCel.Style.Add("border-style", "dotted")
                vCel.Style.Add("border-width", "1px")
                vCel.Style.Add("border-color", "#548DD3 #548DD3 #A7C5E9 #548DD3")
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "normal")
                vCel.Style.Add("font-size", "12px")
                vCel.Style.Add("color", "#00469B")
                '' *** grid detalhes tblDetCol_5
            ElseIf vClass1 = "tblDetCol_5" Then
                ' No border or background is set here, and tblDetCol_5 and tblDetCol_5_tbTot add
                ' the same four properties.
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "11px")
                vCel.Style.Add("color", "#808080")
            ElseIf vClass1 = "tblDetCol_5_tbTot" Then
                vCel.Style.Add("padding", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "11px")
                vCel.Style.Add("color", "#808080")
                '' *** grid detalhes tblDetCol_6
            ElseIf vClass1 = "tblDetCol_6" Then
                ' As with level 5, the plain and _tbTot names add identical properties: 5px
                ' padding and small normal-weight text.
                vCel.Style.Add("padding", "5px")
                vCel.Style.Add("font-weight", "normal")
                vCel.Style.Add("font-size", "10px")
                vCel.Style.Add("color", "#808000")
            ElseIf vClass1 = "tblDetCol_6_tbTot" Then
                vCel.Style.Add("padding", "5px")
                vCel.Style.Add("font-weight", "normal")
                vCel.Style.Add("font-size", "10px")
                vCel.Style.Add("color", "#808000")
                '' *** grid detalhes tblPnlCntLn1
            ElseIf vClass1 = "tblPnlCntLn1" Then
                ' The border shorthand sets width, style and colour on all four sides in one
                ' declaration. Text is right-aligned, with padding only at top and right.
                vCel.Style.Add("border", "1px solid #9E9D8F")
                vCel.Style.Add("padding-top", "2px")
                vCel.Style.Add("padding-right", "2px")
                vCel.Style.Add("font-weight", "normal")
                vCel.Style.Add("font-size", "11px")
                vCel.Style.Add("color", "#004685")
                vCel.Style.Add("text-align", "right")
                '' *** grid detalhes tblPnlCntLn2
            ElseIf vClass1 = "tblPnlCntLn2" Then
                ' Differs from tblPnlCntLn1 only in bold weight.
                vCel.Style.Add("border", "1px solid #9E9D8F")
                vCel.Style.Add("padding-top", "2px")
                vCel.Style.Add("padding-right", "2px")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("font-size", "11px")
                vCel.Style.Add("color", "#004685")
                vCel.Style.Add("text-align", "right")
            ElseIf vClass1 = "tblPnlCntLn2C" Then
                ' A centred variant of tblPnlCntLn2 that drops the right padding, since the text
                ' no longer sits against the right edge.
                vCel.Style.Add("border", "1px solid #9E9D8F")
                vCel.Style.Add("padding-top", "2px")
                vCel.Style.Add("font-size", "11px")
                vCel.Style.Add("color", "#004685")
                vCel.Style.Add("font-weight", "bold")
                vCel.Style.Add("text-align", "center")
                '' *** grid detalhes tblPnlCntLnP
            ElseIf vClass1 = "tblPnlCntLnP" Then
                ' Same box as tblPnlCntLn1 but with grey #808080 text.
                vCel.Style.Add("border", "1px solid #9E9D8F")
                vCel.Style.Add("padding-top", "2px")
                vCel.Style.Add("padding-right", "2px")
                vCel.Style.Add("font-weight", "normal")
                vCel.Style.Add("font-size", "11px")
                vCel.Style.Add("color", "#808080")
                vCel.Style.Add("text-align", "right")
            ElseIf vClass1 = "tblPnlCntNormal" Then
                ' These six names set only background-color, so each is meant to follow a
                ' tblPnlCntLn word to tint the cell. If two of them are listed, the later colour
                ' stays.
                vCel.Style.Add("background-color", "#DCD9C7")
            ElseIf vClass1 = "tblPnlCntVerde" Then
                vCel.Style.Add("background-color", "#DDFFDD")
            ElseIf vClass1 = "tblPnlCntAmarela" Then
                vCel.Style.Add("background-color", "#FFFFCC")
            ElseIf vClass1 = "tblPnlCntLaranja" Then
                vCel.Style.Add("background-color", "#FFEFD2")
            ElseIf vClass1 = "tblPnlCntCinza" Then
                vCel.Style.Add("background-color", "#EEEEEE")
            ElseIf vClass1 = "tblPnlCntVermelha" Then
                vCel.Style.Add("background-color", "#FFDFDF")
            End If
            ' Fetches the next word from the same vClasses used for the first one. This is the
            ' only step that moves the loop toward its empty-string exit, so every word, including
            ' one that matches no branch, reaches it.
            vClass1 = gFunPegaPalDelimitado(vClasses, " ")
        Loop

    End Sub
End Module
