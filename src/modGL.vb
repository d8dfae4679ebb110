Imports System.IO
Imports System.IO.Compression
Imports System.Net.Mail
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI.Control
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Module modGL
    Public gWordCrypt As String = "CHANGE_ME_CRYPT_KEY"
    '#DDDDDD = cinza
    Public gCorRed As String = "Salmon"  'Vermelho Claro
    Public gCorGreen As String = "PaleGreen" 'Verde Claro
    Public gCorYelow As String = "#ffff66" 'Amarelo Claro
    ''' <summary>
    ''' Returns the first word of a name in lower case with only its initial capitalised; a blank or
    ''' all-space input gives an empty string. Example: "  JOSE carlos " is trimmed, cut before the
    ''' first space to "JOSE", lowered to "jose" and returned as "Jose".
    ''' </summary>
    Function mPegaPriNome(ByVal vNome As String) As String
        Dim tNome As String
        tNome = Trim(vNome)

        If Trim(tNome) = "" Then
            mPegaPriNome = ""
            Exit Function
        End If

        ' Mid up to InStr - 1 keeps the characters before the first space; trimming first means
        ' that space is never a leading one, so the word here is never empty.
        If InStr(tNome, " ") > 0 Then
            tNome = LCase(Mid(tNome, 1, InStr(tNome, " ") - 1))
        Else
            tNome = LCase(tNome)
        End If
        ' The Mid statement overwrites the first character in place; it needs at least one
        ' character, which the blank check above guarantees.
        Mid(tNome, 1, 1) = UCase(Mid(tNome, 1, 1))
        tNome = Trim(tNome)

        mPegaPriNome = tNome

    End Function
    ''' <summary>
    ''' Builds a 30-character string from thirty picks of Random.Next(chars.Length), which returns 0
    ''' up to Length - 1, so every pick lands inside the array and the result holds only ASCII
    ''' letters and digits.
    ''' </summary>
    Function GenerateRandomString() As String
        ' Create random class object.
        Dim random As New Random
        ' Create string of characters.
        Dim chars() As Char = "abcdefghighlmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789".ToCharArray
        ' Start empty string.
        Dim result As String = String.Empty
        ' Loop 30 times.
        For i As Integer = 0 To 29
            ' Append random character.
            result += chars(random.[Next](chars.Length))
        Next
        ' Return string.
        Return result
    End Function
    ''' <summary>
    ''' Strips leading zeros by finding the first character that is not "0" and returning the text
    ''' from there. Example: "00120" gives "120". An empty string, or one made only of zeros, leaves
    ''' tPos at 0, so the input comes back unchanged ("000" stays "000").
    ''' </summary>
    Function gFunGetTiraZero(ByVal vTexto As String) As String
        Dim tPos As Integer
        Dim tI As Integer
        For tI = 1 To Len(vTexto)
            If Mid(vTexto, tI, 1) = "0" Then
            Else
                tPos = tI
                Exit For
            End If
        Next
        ' tPos is an Integer tested as a Boolean: any non-zero position counts as found.
        If tPos Then
            gFunGetTiraZero = Mid(vTexto, tPos)
        Else
            gFunGetTiraZero = vTexto
        End If
    End Function
    ''' <summary>
    ''' Returns the text after the last dot when it is at most four characters long; otherwise, or
    ''' with no dot, it returns an empty string. tExt counts the characters already passed while
    ''' scanning backwards. Example: "a.docx" passes x, c, o, d (tExt reaches 4) and then meets the
    ''' dot, giving "docx"; "a.jpeg5" has a fifth character before the dot, where tExt &gt; 3 ends
    ''' the scan with "".
    ''' </summary>
    Function gFunGetFileExt(ByVal vFile As String) As String
        Dim tI As Integer
        Dim tExt As Integer
        vFile = Trim(vFile)
        ' The InStr test only skips the scan when there is no dot at all; a dot further back than
        ' four characters still yields "".
        If InStr(vFile, ".") > 0 Then
            For tI = Len(vFile) To 1 Step -1
                If Mid(vFile, tI, 1) = "." Then
                    Return Mid(vFile, tI + 1)
                End If
                If tExt > 3 Then
                    Return ""
                End If
                tExt = tExt + 1
            Next

            Return ""

        End If

        Return ""

    End Function

    ''' <summary>
    ''' Turns each CR LF pair into CR followed by "&lt;BR&gt;": the prefix keeps the text up to and
    ''' including the CR, and the tail restarts after the LF, so the LF is dropped. Example: "a"
    ''' &amp; CR &amp; LF &amp; "b" becomes "a" &amp; CR &amp; "&lt;BR&gt;b". A lone CR or a lone LF
    ''' is left as it is.
    ''' </summary>
    Function gFunTrataNLHTML(ByVal vTexto As String) As String
        Dim tI As Integer
        Dim tPI As String
        Dim tPF As String
        Dim tTexto As String
        tTexto = vTexto
        tI = InStr(tTexto, Chr(13) + Chr(10))
        ' Searching again from the start still ends, because each pass removes one LF and so one
        ' CR LF pair.
        Do While tI > 0
            tPI = Mid(tTexto, 1, tI) + "<BR>"
            tPF = Mid(tTexto, tI + 2)
            tTexto = tPI + tPF
            tI = InStr(tTexto, Chr(13) + Chr(10))
        Loop
        gFunTrataNLHTML = tTexto
    End Function

    ''' <summary>
    ''' Encodes a string in two steps: XOR each character with the matching character of
    ''' CryptString, cycling through the key, then write each result in hexadecimal. Decrypt
    ''' reverses both steps with the same key. Example: "A" (65) with key "B" (66) gives 65 Xor 66 =
    ''' 3, written as "03".
    ''' </summary>
    Function Crypt(ByVal ToCrypt As String, ByVal CryptString As String) As String
        Dim I As Integer, CryptCount As Long, L As Long
        Dim ToReturn As String
        ' ToReturn is pre-filled with spaces so the Mid statement can overwrite it one position at
        ' a time; its length equals the input's.
        ToReturn = Space(Len(ToCrypt))
        CryptCount = 1
        For L = 1 To Len(ToCrypt)
            ' Wraps the key index back to the first key character once the key is used up, so a
            ' short key repeats across a longer text.
            If CryptCount > Len(CryptString) Then CryptCount = 1
            Mid(ToReturn, L, 1) = _
                Chr(Asc(Mid(ToCrypt, L, 1)) Xor Asc(Mid(CryptString, CryptCount, 1)))
            ' When a character equals its key character the XOR is 0; the original character is
            ' stored instead, so the output never holds a zero character. Decrypt applies the same
            ' rule, and because the stored character again equals the key character, it restores
            ' that same original, keeping the round trip intact.
            If Asc(Mid(ToReturn, L)) = 0 Then Mid(ToReturn, L, 1) = Mid(ToCrypt, L, 1)
            CryptCount = CryptCount + 1
        Next

        Crypt = ""
        For I = 1 To Len(ToReturn)
            ' Hex returns a single digit for codes below 16; the leading "0" pads those so each
            ' code below 256 takes exactly two hex digits, which Decrypt's pairwise reading relies
            ' on.
            If Len(Hex(Asc(Mid(ToReturn, I, 1)))) = 1 Then
                Crypt = Crypt & "0" & Hex(Asc(Mid(ToReturn, I, 1)))
            Else
                Crypt = Crypt & Hex(Asc(Mid(ToReturn, I, 1)))
            End If
        Next
    End Function

    ''' <summary>
    ''' Reverses Crypt: reads the input two hex digits at a time back into characters, then XORs
    ''' them with the cycling key under the same zero rule. Input that is blank after trimming, or
    ''' starts with "-", comes back trimmed but otherwise as given.
    ''' </summary>
    Function Decrypt(ByVal ToCrypt As String, ByVal CryptString As String) As String
        ' Our variables
        Dim I As Integer, CryptCount As Long, L As Long, tTmp As String
        Dim ToReturn, tmpCrypt As String
        Dim isHex As Boolean

        ToReturn = ""
        tTmp = Trim(ToCrypt)
        If tTmp = "" Or Mid(tTmp, 1, 1) = "-" Then
            Return tTmp
        End If

        ' Converte de Volta para Ascii

        For I = 1 To Len(tTmp) Step 2

            ' Each pair becomes one character code through Hex2Dec; "03" gives Chr(3), which XOR
            ' "B" (66) turns back into "A".
            ToReturn = ToReturn & Chr(Hex2Dec(Mid(tTmp, I, 2)))
        Next I

        ' Same pre-filled buffer as in Crypt, sized to the decoded text, which is half the length
        ' of the hex input.
        tmpCrypt = Space(Len(ToReturn))
        CryptCount = 1

        For L = 1 To Len(ToReturn)
            If CryptCount > Len(CryptString) Then CryptCount = 1
            Mid(tmpCrypt, L, 1) = _
                Chr(Asc(Mid(ToReturn, L, 1)) Xor Asc(Mid(CryptString, CryptCount, 1)))
            ' Mirror of the zero rule in Crypt: a decoded character equal to its key character is
            ' kept unchanged.
            If Asc(Mid(tmpCrypt, L)) = 0 Then Mid(tmpCrypt, L, 1) = Mid(ToReturn, L, 1)
            CryptCount = CryptCount + 1
        Next
        Return tmpCrypt

    End Function

    ''' <summary>
    ''' Converts two hex characters to a number 0 to 255: a digit counts by Val, anything else by
    ''' its upper-case character code minus 65 plus 10, so "A" to "F" map to 10 to 15, and the first
    ''' character is scaled by 16. Example: "3F" gives 3 * 16 + 15 = 63. The characters are not
    ''' checked against the hex range here; IsHex performs that check.
    ''' </summary>
    Function Hex2Dec(ByVal vDig As String) As Integer
        Dim tTmp As Integer
        If Asc(Mid(vDig, 1, 1)) >= 48 And Asc(Mid(vDig, 1, 1)) <= 57 Then
            tTmp = Val(Mid(vDig, 1, 1))
        Else
            tTmp = Asc(UCase(Mid(vDig, 1, 1))) - 65 + 10
        End If
        tTmp = tTmp * 16
        If Asc(Mid(vDig, 2, 1)) >= 48 And Asc(Mid(vDig, 2, 1)) <= 57 Then
            Hex2Dec = tTmp + (Val(Mid(vDig, 2, 1)))
        Else
            Hex2Dec = tTmp + (Asc(UCase(Mid(vDig, 2, 1))) - 65 + 10)
        End If
    End Function

    ''' <summary>
    ''' True only for a non-empty string in which every character matches [0-9a-fA-F] under Like; an
    ''' empty string, or one with any other character, gives False. Example: "1aF" is True, "1G" is
    ''' False.
    ''' </summary>
    Function IsHex(ByVal strInput As String) As Boolean
        Dim I As Long
        Dim bCheck As Boolean
        Dim strTemp As String

        bCheck = False

        ' Len returns 0 for an empty string, which as a condition counts as False, so the loop and
        ' the True assignment are both skipped.
        If Len(strInput) Then

            For I = 1 To Len(strInput)

                If Not Mid(strInput, I, 1) Like "[0-9a-fA-F]" Then

                    ' Leaving here returns the function's default of False, since IsHex has not
                    ' been assigned yet.
                    Exit Function

                End If

            Next I

            bCheck = True

        End If

        IsHex = bCheck

    End Function

    ''' <summary>
    ''' Counts occurrences of vChar in vPalavra by finding it and cutting the text one character
    ''' after the start of each match. Example: "a.b.c" with "." gives 2. Since the cut moves only
    ''' one character past the match start, a longer search text can be counted in overlapping
    ''' places: "aaa" with "aa" gives 2.
    ''' </summary>
    Function gFunContaChar(ByVal vPalavra As String, ByVal vChar As String) As Integer
        Dim tCont As Integer
        Dim tI As Integer
        Dim tTmp As String

        tCont = 0
        tTmp = vPalavra
        tI = InStr(tTmp, vChar)
        Do While tI > 0
            tCont = tCont + 1
            tTmp = Mid(tTmp, tI + 1)
            tI = InStr(tTmp, vChar)
        Loop
        gFunContaChar = tCont
    End Function

    ''' <summary>
    ''' Sets or clears one bit (0 to 30) of vCodigo and returns the new value: the number is split
    ''' into bits by greedy subtraction of powers of two from 2^30 down, the chosen bit is
    ''' overwritten, and the value is rebuilt from the bits. Example: 5 (bits 0 and 2) with vBit 1
    ''' and True gives 7; 7 with vBit 0 and False gives 6. vCodigo is ByRef but only read.
    ''' </summary>
    Function gFunBinSoma(ByRef vCodigo As Int64, ByVal vBit As Integer, ByVal vValor As Boolean) As Int64
        Dim tI As Integer
        Dim tBin(30) As Boolean

        ' A bit index above 30 lies outside the 31-entry array, so the input comes back unchanged.
        If vBit > 30 Then
            gFunBinSoma = vCodigo
            Exit Function
        End If

        Dim tValor As Int64
        tValor = vCodigo
        ' Greedy split: a power that fits into the remainder is marked and subtracted. For 5: 2^2
        ' = 4 fits (remainder 1), 2^1 does not, 2^0 fits.
        For tI = 30 To 0 Step -1
            If 2 ^ tI > tValor Then
                tBin(tI) = False
            Else
                tBin(tI) = True
                tValor = tValor - (2 ^ tI)
            End If
        Next
        ' Only the requested bit changes; all other bits are copied from the split above.
        tBin(vBit) = vValor
        tValor = 0
        For tI = 30 To 0 Step -1
            If tBin(tI) Then tValor = tValor + (2 ^ tI)
        Next
        gFunBinSoma = tValor

    End Function
    ''' <summary>
    ''' Returns one bit (0 to 30) of vCodigo using the same greedy split as gFunBinSoma; an index
    ''' above 30 gives False. Example: 6 has bits 1 and 2 set, so bit 1 is True and bit 0 is False.
    ''' </summary>
    Function gFunBinGetBit(ByVal vCodigo As Int64, ByVal vBit As Integer) As Boolean
        Dim tI As Integer
        Dim tBin(30) As Boolean

        If vBit > 30 Then

            gFunBinGetBit = False
            Exit Function
        End If

        Dim tValor As Int64
        tValor = vCodigo
        For tI = 30 To 0 Step -1
            If 2 ^ tI > tValor Then

                tBin(tI) = False
            Else
                tBin(tI) = True
                tValor = tValor - (2 ^ tI)
            End If
        Next

        gFunBinGetBit = tBin(vBit)

    End Function
    ''' <summary>
    ''' True when every character is an ASCII digit 0 to 9; a sign, space or decimal separator makes
    ''' it False. An empty string gives True, since the loop never runs.
    ''' </summary>
    Function gFunIsNumeric(ByVal vTexto As String) As Boolean
        Dim tI As Long
        gFunIsNumeric = True
        For tI = 1 To Len(vTexto)
            If Asc(Mid(vTexto, tI, 1)) > Asc("9") Or Asc(Mid(vTexto, tI, 1)) < Asc("0") Then
                gFunIsNumeric = False
                Exit Function
            End If
        Next

        Return True

    End Function
    ''' <summary>
    ''' Truncates toward zero by cutting the number's text at its decimal separator. Str always
    ''' writes "." as separator and a leading space for non-negative values. Example: 12.7 becomes "
    ''' 12.7", then " 12", and Val returns 12; -3.9 gives -3.
    ''' </summary>
    Function gFunFixa(vValor As Decimal) As Decimal

        Dim tValor As String
        tValor = Str(vValor)
        If InStr(tValor, ".") > 0 Then
            tValor = Mid(tValor, 1, InStr(tValor, ".") - 1)
        End If
        If InStr(tValor, ",") > 0 Then
            tValor = Mid(tValor, 1, InStr(tValor, ",") - 1)
        End If
        gFunFixa = Val(tValor)

    End Function


    ''' <summary>
    ''' Cuts a value to vDec decimal places by scaling up, truncating with gFunFixa and scaling
    ''' back, so digits beyond vDec are dropped rather than rounded. Example: 2.349 with 2 decimals
    ''' becomes 234.9, then 234, then 2.34; -1.555 gives -1.55.
    ''' </summary>
    Function gFunArredonda(vValor As Decimal, vDec As Integer) As Decimal
        Dim tValor As Decimal
        tValor = gFunFixa(vValor * (10 ^ vDec))
        gFunArredonda = tValor / (10 ^ vDec)
    End Function

    '#########################################################################################
    'Funcao: gFunCalcValorMinimoArr                                                          #
    'Objetivo: Retorna Valor Minimo para Zerar P.Venda Arredondado apartir do Percentual     #
    '          de Desconto                                                                   #
    '#########################################################################################
    'Entrada: vValor                                                                         #
    '         vPercDesc = Percentual desconto                                                #
    '#########################################################################################
    'Retorno: Valor Minimo Arredondade para zerar Preco Venda                                #
    '#########################################################################################
    Function gFunCalcValorMinimoArr(vValor As Single, ByRef vPercDesc As Single) As Single
        ' Finds the price after discount, truncated to the sale decimals, whose real discount does
        ' not exceed the one requested. The trial percentage starts at vPercDesc and is lowered by
        ' any excess until the real discount, recomputed from the truncated price and itself
        ' truncated to two decimals, is at or below the request.
        Dim tPercDescCalc As Single
        Dim tPercDescAnte As Single
        Dim tPercDescAtual As Single
        Dim tValAtu As Single
        Dim tDif As Single
        ' A zero price returns 0 at once, which also keeps the divisions by vValor below from
        ' running; vPercDesc then stays unchanged.
        If vValor = 0 Then
            gFunCalcValorMinimoArr = 0
            Exit Function
        End If
        tPercDescAnte = vPercDesc
        ' The decimal count comes from gFunPegaParametro for "gParMatCasaDecVend", with "2" passed
        ' as its second argument; the same call is repeated inside the loop.
        tValAtu = gFunArredonda((vValor - (tPercDescAnte * vValor / 100)), gFunPegaParametro("gParMatCasaDecVend", "2"))
        tPercDescAtual = gFunArredonda(((vValor - tValAtu) * 100 / vValor), 2)
        tDif = tPercDescAtual - vPercDesc
        ' Worked example with two decimals: price 3.33 at 10 percent gives 2.997, truncated to
        ' 2.99, whose real discount is 0.34 * 100 / 3.33 = 10.21; the excess 0.21 lowers the trial
        ' rate to 9.79, giving 3.004 truncated to 3.00 and a real discount of 9.90, which is below
        ' 10 and ends the loop.
        Do While tDif > 0
            tPercDescAnte = tPercDescAnte - tDif
            tValAtu = gFunArredonda((vValor - (tPercDescAnte * vValor / 100)), gFunPegaParametro("gParMatCasaDecVend", "2"))
            tPercDescAtual = gFunArredonda(((vValor - tValAtu) * 100 / vValor), 2)
            tDif = tPercDescAtual - vPercDesc
        Loop
        ' Two results leave the function: the price as return value and the real discount through
        ' the ByRef vPercDesc, which overwrites the caller's variable.
        gFunCalcValorMinimoArr = tValAtu
        vPercDesc = tPercDescAtual
    End Function
    ''' <summary>
    ''' Computes VlrBaseST and VlrST, returned through the ByRef parameters: the value plus its IPI
    ''' share, marked up by vMVA percent, gives the base; the base at vAliICMSEst percent minus the
    ''' plain value at vAliICMSOut percent gives VlrST. Example: value 100, IPI 10, MVA 40, rates 18
    ''' and 12 give base 110 * 1.4 = 154 and 27.72 - 12 = 15.72. Math.Round with two decimals rounds
    ''' midpoints to even, so 0.125 becomes 0.12.
    ''' </summary>
    Sub mFunCalcSub(ByRef VlrBaseST As Decimal, ByRef VlrST As Decimal, ByVal vValor As Decimal, ByVal vAliIPI As Decimal, ByVal vMVA As Decimal, _
                    ByVal vAliICMSEst As Decimal, ByVal vAliICMSOut As Decimal)

        Dim tValor As Decimal
        tValor = vValor + Math.Round(vAliIPI * vValor / 100, 2)
        VlrBaseST = Math.Round(tValor * (1 + (vMVA / 100)), 2)
        VlrST = Math.Round(((VlrBaseST * vAliICMSEst / 100) - (vValor * vAliICMSOut / 100)), 2)
    End Sub
    '#########################################################################################
    'Funcao: gFunPreencheCombo                                                               #
    'Objetivo: Garante que somente um combo seja preenchido                                  #
    '#########################################################################################
    'Entrada: vCombo                                                                         #
    '#########################################################################################
    'Retorno: False=Error  True=OK.                                                          #
    '#########################################################################################
    Function gFunPreencheCombo(ByRef vCombo As DropDownList, ByVal vValor As String) As Boolean
        ' Selects the first item whose Value equals vValor and clears Selected on every other
        ' item, so at most one stays selected; returns whether a match was found. With no match
        ' every item ends unselected, with duplicate values only the first is selected, and an
        ' empty list returns False.
        Dim tI As Integer
        Dim tAchou As Boolean
        tAchou = False

        If vCombo.Items.Count > 0 Then
            For tI = 0 To vCombo.Items.Count - 1
                If tAchou Then
                    vCombo.Items(tI).Selected = False
                ElseIf vCombo.Items(tI).Value = vValor Then
                    vCombo.Items(tI).Selected = True
                    tAchou = True
                ElseIf vCombo.Items(tI).Selected Then
                    vCombo.Items(tI).Selected = False
                End If
            Next
        End If

        gFunPreencheCombo = tAchou
    End Function
    '#########################################################################################
    'Funcao: gFunPrimeiroDiaUtil                                                             #
    'Objetivo: Retorna o primero dia util da data                                            #
    '#########################################################################################
    'Entrada: vData                                                                          #
    '#########################################################################################
    'Retorno: Primeiro dia util                                                              #
    '#########################################################################################
    Function gFunPrimeiroDiaUtil(ByVal vData As Date) As Date
        ' Moves a weekend date to the following Monday: Weekday with Sunday as first day returns 1
        ' for Sunday (one day added) and 7 for Saturday (two days added); every other day comes
        ' back unchanged.
        If Weekday(vData, FirstDayOfWeek.Sunday) = 1 Then
            gFunPrimeiroDiaUtil = DateAdd(DateInterval.Day, 1, vData)
        ElseIf Weekday(vData, FirstDayOfWeek.Sunday) = 7 Then
            gFunPrimeiroDiaUtil = DateAdd(DateInterval.Day, 2, vData)
        Else
            gFunPrimeiroDiaUtil = vData
        End If

    End Function

    '#########################################################################################
    'Funcao: gFunCheckIE                                                                     #
    'Objetivo: Validar Inscricao Estadual                                                    #
    '#########################################################################################
    'Entrada: vUF, vINSC                                                                     #
    '#########################################################################################
    'Retorno: False=Error  True=OK.                                                          #
    '#########################################################################################
    Function gFunCheckIE(ByVal vUF As String, ByVal vINSC As String, ByRef vMSG As String) As Boolean
        ' Blank, "ISENTO" or "ISENTA" pass for any UF, even a blank one. Otherwise the UF must be
        ' one of the listed codes, matched exactly in upper case and without spaces; the number is
        ' then reduced to its digits by gFunRetornaNumero and routed by UF and digit count to a
        ' check-digit routine with its own weight string, digit position and modulus. On failure
        ' vMSG receives a message; on success vMSG is left as the caller passed it.
        Dim TInscTmp As String, tFator_p As Integer, tFator_f As Integer, tPeso As String, tPosDig As Integer, tMD As Integer, tMascIE As String
        Dim tFator1 As Integer, tFator2 As Integer

        tMascIE = ""
        gFunCheckIE = False
        '#############################################################
        '###VERIFICAR SE A INSCRIÇÃO É IGUAL A BRANCO OU ISENTO      #
        '#############################################################
        If Trim(vINSC) = "" Or Trim(UCase(vINSC)) = "ISENTO" Or Trim(UCase(vINSC)) = "ISENTA" Then
            gFunCheckIE = True
            Exit Function
        End If

        If Trim(vUF) = "" Then
            gFunCheckIE = False
            vMSG = "Estado não preenchido"
            Exit Function
        End If

        If Not (vUF = "AC" Or vUF = "AL" Or vUF = "AP" Or vUF = "AM" Or vUF = "BA" Or vUF = "CE" Or vUF = "DF" Or vUF = "ES" Or vUF = "GO" Or vUF = "MA" Or vUF = "MT" Or vUF = "MS" Or vUF = "MG" _
            Or vUF = "PA" Or vUF = "PB" Or vUF = "PR" Or vUF = "PE" Or vUF = "PI" Or vUF = "RJ" Or vUF = "RN" Or vUF = "RS" Or vUF = "RO" Or vUF = "RR" Or vUF = "SC" Or vUF = "SP" Or vUF = "SE" Or vUF = "TO") Then

            gFunCheckIE = False
            vMSG = "Estado não cadastrado"
            Exit Function
        End If
        '#############################################################

        '#############################################################
        '###FAZER VERIFICAÇÃO NA INSC. ESTADUAL                      #
        '#############################################################

        ' # ####################################################################################
        ' # ############DESCRIÇÃO DAS VARIÁVEIS
        ' # TInscTmp = Contem o numero do cadastro contabil que será validado.
        ' # Esta sendo utilizado na Verificação das demais rotinas.
        ' # tFator_p = No caso do Estado do P.E. calculo da primeira multiplicação por 11.
        ' # tFator_f = No caso do Estado do RJ Resultado do calculo no fator final.
        ' # tPeso = String contendo o peso.
        ' # tPosDig = Posição onde, o digito é validado ex: Mid(TInscTmp, 13, 1).
        ' # tMD = Modulo onde vai ser calculado o Digito Verificador.
        ' # vMSG = MSG de erro.
        ' # tMascIE = Nome da máscara da Inscr. Estadual.

        ' # ####################################################################################

        TInscTmp = gFunRetornaNumero(vINSC)

        '# ############SP##################
        If vUF = "SP" Then
            ' SP needs exactly 12 digits. When the raw input does not start with "P", digit 9 is
            ' checked with weights "1345678X" and then digit 12 with "32X98765432" (X counts as
            ' 10); with a leading "P" only digit 9 is checked.
            If Len(TInscTmp) = 12 Then
                If Mid(vINSC, 1, 1) <> "P" Then
                    If IE_Rotina_D(TInscTmp, vUF, "1345678X", 9, 11, vMSG) = False Then
                        gFunCheckIE = False
                        Exit Function
                    Else
                        If IE_Rotina_D(TInscTmp, vUF, "32X98765432", 12, 11, vMSG) = False Then
                            gFunCheckIE = False
                            Exit Function
                        Else
                            gFunCheckIE = True
                        End If
                    End If
                Else
                    If IE_Rotina_D(TInscTmp, vUF, "1345678X", 9, 11, vMSG) = False Then
                        gFunCheckIE = False
                        Exit Function
                    Else
                        gFunCheckIE = True
                    End If
                End If
            Else
                vMSG = "Tamanho da Inscrição Estadual está incorreto"
                gFunCheckIE = False
                Exit Function
            End If
            '# #################################################################################
        ElseIf (vUF = "AC" And Len(TInscTmp) = 9) Or _
            (vUF = "AM" And Len(TInscTmp) = 9) Or _
            (vUF = "CE" And Len(TInscTmp) = 9) Or _
            (vUF = "ES" And Len(TInscTmp) = 9) Or _
            (vUF = "GO" And Len(TInscTmp) = 9 And (TInscTmp < "101031050" Or TInscTmp > "101199979")) Or _
            (vUF = "MA" And Len(TInscTmp) = 9) Or _
            (vUF = "MS" And Len(TInscTmp) = 9) Or _
            (vUF = "PA" And Len(TInscTmp) = 9) Or _
            (vUF = "PB" And Len(TInscTmp) = 9) Or _
            (vUF = "PI" And Len(TInscTmp) = 9) Or _
            (vUF = "SC" And Len(TInscTmp) = 9) Or _
            (vUF = "SE" And Len(TInscTmp) = 9) Or _
            (vUF = "AC" And Len(TInscTmp) = 13) Or _
            (vUF = "BA" And Len(TInscTmp) = 8) Or _
            (vUF = "DF" And Len(TInscTmp) = 13) Or _
            (vUF = "GO" And Len(TInscTmp) = 9 And _
             TInscTmp >= "101031050" And TInscTmp <= "101199979") Or _
            (vUF = "PR" And Len(TInscTmp) = 10) Or _
            (vUF = "PE" And Len(TInscTmp) = 14) Or _
            (vUF = "PE" And Len(TInscTmp) = 9) Or _
            (vUF = "RJ" And Len(TInscTmp) = 8) Or _
            (vUF = "RS" And Len(TInscTmp) = 10) Or _
            (vUF = "RO" And Len(TInscTmp) = 9) Or _
            (vUF = "RO" And Len(TInscTmp) = 14) Then
            ' Inside this branch the UF and length already match the outer list. Since And binds
            ' tighter than Or, the GO condition reads as GO outside the range 101031050 to
            ' 101199979. All these take one check digit at position 9 with weights 9 down to 2 and
            ' modulus 11, and a remainder of 0 or 1 expects 0. Nine-digit strings compare as text,
            ' which for equal lengths follows numeric order.
            If (vUF = "AC" And Len(TInscTmp) = 9) Or _
               vUF = "AM" Or vUF = "CE" Or vUF = "ES" Or _
               vUF = "GO" And (TInscTmp < "101031050" Or TInscTmp > "101199979") Or _
               vUF = "MA" Or vUF = "MS" Or vUF = "TO" Or vUF = "PA" Or _
               vUF = "PB" Or vUF = "PI" Or vUF = "SC" Or vUF = "SE" Then

                If IE_Rotina_E(TInscTmp, vUF, "98765432", 9, 0, 0, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If
                Exit Function

            ElseIf vUF = "AC" And Len(TInscTmp) = 13 Then
                ' AC with 13 digits carries two check digits: position 12 from the first 11
                ' digits, then position 13 from the first 12, so the second check includes the
                ' first check digit.
                If IE_Rotina_E(TInscTmp, vUF, "43298765432", 12, 0, 0, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    If IE_Rotina_E(TInscTmp, vUF, "543298765432", 13, 0, 0, 11, vMSG) = False Then
                        gFunCheckIE = False
                        Exit Function
                    Else
                        gFunCheckIE = True
                    End If
                End If
            ElseIf vUF = "BA" And Len(TInscTmp) = 8 Then
                ' BA: a first digit of 0 to 5 or 8 selects modulus 10, any other modulus 11. Digit
                ' 8 is checked first with weights that skip positions 7 and 8, then digit 7 with
                ' weight 2 on position 8, so the last digit feeds into the other check.
                If InStr("0123458", Mid(TInscTmp, 1, 1)) > 0 Then
                    If IE_Rotina_E(TInscTmp, vUF, "76543200", 8, 0, 0, 10, vMSG) = False Then
                        gFunCheckIE = False
                        Exit Function
                    Else
                        If IE_Rotina_E(TInscTmp, vUF, "87654302", 7, 0, 0, 10, vMSG) = False Then
                            gFunCheckIE = False
                            Exit Function
                        Else
                            gFunCheckIE = True
                        End If
                    End If
                Else
                    If IE_Rotina_E(TInscTmp, vUF, "76543200", 8, 0, 0, 11, vMSG) = False Then
                        gFunCheckIE = False
                        Exit Function
                    Else
                        If IE_Rotina_E(TInscTmp, vUF, "87654302", 7, 0, 0, 11, vMSG) = False Then
                            gFunCheckIE = False
                            Exit Function
                        Else
                            gFunCheckIE = True
                        End If
                    End If
                End If
            ElseIf vUF = "DF" And Len(TInscTmp) = 13 Then
                ' DF works like AC's 13-digit form, checking position 12 and then 13; the trailing
                ' zero weights keep the digits not yet checked out of each sum.
                If IE_Rotina_E(TInscTmp, vUF, "4329876543200", 12, 0, 0, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    If IE_Rotina_E(TInscTmp, vUF, "5432987654320", 13, 0, 0, 11, vMSG) = False Then
                        gFunCheckIE = False
                        Exit Function
                    Else
                        gFunCheckIE = True
                    End If
                End If
            ElseIf vUF = "GO" And Len(TInscTmp) = 9 And _
                 TInscTmp >= "101031050" And _
                 TInscTmp <= "101199979" Then
                ' GO inside that range passes vFator_f = 1, so a remainder of 0 expects the digit
                ' 1 instead of 0.
                If IE_Rotina_E(TInscTmp, vUF, "98765432", 9, 0, 1, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If
            ElseIf vUF = "PR" And Len(TInscTmp) = 10 Then
                ' PR: digit 9 is checked from the first 8 digits, then digit 10 from the first 9.
                If IE_Rotina_E(TInscTmp, vUF, "3276543200", 9, 0, 0, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    If IE_Rotina_E(TInscTmp, vUF, "4327654320", 10, 0, 0, 11, vMSG) = False Then
                        gFunCheckIE = False
                        Exit Function
                    Else
                        gFunCheckIE = True
                    End If
                End If
            ElseIf vUF = "PE" And Len(TInscTmp) = 14 Then
                ' PE with 14 digits has one check digit at position 14; a remainder of 0 expects
                ' 1.
                If IE_Rotina_E(TInscTmp, vUF, "54321987654320", 14, 0, 1, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If

            ElseIf vUF = "PE" And Len(TInscTmp) = 9 Then
                If IE_Rotina_PE(TInscTmp, vUF, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If
            ElseIf vUF = "RS" And Len(TInscTmp) = 10 Then
                If IE_Rotina_E(TInscTmp, vUF, "2987654320", 10, 0, 0, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If
            ElseIf vUF = "RO" And Len(TInscTmp) = 9 Then
                ' RO with 9 digits: the leading zero weights leave the first three digits out of
                ' the sum; a remainder of 0 expects 1, as in the 14-digit form.
                If IE_Rotina_E(TInscTmp, vUF, "000654320", 9, 0, 1, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If
            ElseIf vUF = "RO" And Len(TInscTmp) = 14 Then
                If IE_Rotina_E(TInscTmp, vUF, "65432987654320", 14, 0, 1, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If
            ElseIf vUF = "RJ" Then
                ' Only an 8-digit RJ number reaches here; digit 8 is checked from the first 7.
                If IE_Rotina_E(TInscTmp, vUF, "2765432", 8, 0, 0, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If

            End If

        Else
            ' Combinations not in the list above. AP numbers below 030170010 add 5 to the sum and
            ' expect 0 on a remainder of 0; those from 030170010 up to 030190229 add 9 and expect
            ' 1; higher numbers add nothing and expect 0.
            If vUF = "AP" And Len(TInscTmp) = 9 Then
                If TInscTmp < "030170010" Then
                    tFator1 = 5
                    tFator2 = 0
                ElseIf TInscTmp >= "030170010" And TInscTmp < "030190230" Then
                    tFator1 = 9
                    tFator2 = 1
                Else
                    tFator1 = 0
                    tFator2 = 0
                End If
                If IE_Rotina_E(TInscTmp, vUF, "98765432", 9, tFator1, tFator2, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If
            ElseIf vUF = "TO" And (Len(TInscTmp) = 11 Or Len(TInscTmp) = 9) Then
                If Len(TInscTmp) = 9 Then
                    ' A 9-digit TO number gets "00" inserted after its first two digits, turning
                    ' it into the 11-digit form; the weights "98007654320" then skip those two
                    ' positions, and the check digit sits at position 11.
                    TInscTmp = Mid(TInscTmp, 1, 2) & "00" & Mid(TInscTmp, 3)
                End If
                If IE_Rotina_E(TInscTmp, vUF, "98007654320", 11, 0, 0, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If
            ElseIf vUF = "MT" Then
                ' MT is accepted with any digit count and no check-digit test.
                gFunCheckIE = True
            ElseIf vUF = "MG" And Len(TInscTmp) = 13 Then
                ' MG with 13 digits: digit 12 goes through IE_Rotina_A, then digit 13 through
                ' IE_Rotina_E, whose weights use Y as 11 and X as 10.
                If IE_Rotina_A(TInscTmp, vUF, "121212121212", 12, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    If IE_Rotina_E(TInscTmp, vUF, "32YX98765432", 13, 0, 0, 11, vMSG) = False Then
                        gFunCheckIE = False
                        Exit Function
                    Else
                        gFunCheckIE = True
                    End If
                End If
            ElseIf vUF = "RR" And Len(TInscTmp) = 9 Then
                ' RR: digit 9 is the weighted sum of the first 8 digits (weights 1 to 8) modulo 9,
                ' taken directly rather than subtracted from the modulus.
                If IE_Rotina_D(TInscTmp, vUF, "123456780", 9, 9, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If
            ElseIf (vUF = "RN" Or vUF = "AL") And Len(TInscTmp) = 9 Then

                ' RN and AL use IE_Rotina_BD, which multiplies the sum by 10 before taking the
                ' remainder modulo 11.
                If IE_Rotina_BD(TInscTmp, vUF, "987654320", 9, 11, vMSG) = False Then
                    gFunCheckIE = False
                    Exit Function
                Else
                    gFunCheckIE = True
                End If
            Else
                ' Every UF and length combination not handled above ends here. The mask only
                ' describes the expected layout inside the message; nothing is checked against it,
                ' and a UF with no mask entry leaves the second brackets empty.
                If vUF = "AC" Or vUF = "DF" Then
                    tMascIE = "99.999.999/999-99"
                ElseIf vUF = "AM" Or vUF = "AP" Or vUF = "CE" Or vUF = "GO" Or _
                    vUF = "MS" Or vUF = "MT" Or vUF = "PA" Or vUF = "PB" Or vUF = "PI" Or _
                    vUF = "RN" Or vUF = "AL" Then
                    tMascIE = "99.999.999-9"
                ElseIf vUF = "BA" Or vUF = "RJ" Then
                    tMascIE = "99.999.999"
                ElseIf vUF = "ES" Or vUF = "MA" Then
                    tMascIE = "999.999.99-9"
                ElseIf vUF = "MG" Then

                    tMascIE = "999.999.999-9999"
                ElseIf vUF = "MT" Then
                    tMascIE = "9999999999-9"

                ElseIf vUF = "PE" Then
                    tMascIE = "99.9.999.9999999-9 ou 999999999"
                ElseIf vUF = "PR" Then
                    tMascIE = "99.999.999-99"
                ElseIf vUF = "RO" Then
                    tMascIE = "9999999999999-9"
                ElseIf vUF = "RS" Then
                    tMascIE = "999/9999999"
                ElseIf vUF = "SC" Or vUF = "SE" Then
                    tMascIE = "999.999.999"
                ElseIf vUF = "SP" Then
                    tMascIE = "999.999.999-999"
                ElseIf vUF = "TO" Then
                    tMascIE = "99.99.999.999-9"
                End If
                vMSG = "A Inscrição Estadual está incorreta, ele não se encaixa no padrão do estado [" & vUF & "] [" & tMascIE & "]"
                gFunCheckIE = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Inserts "0" after the third digit, multiplies each digit by its weight, writes the products
    ''' side by side as text and adds up their single digits, so a product of 14 contributes 1 + 4.
    ''' The check digit is the distance to the next multiple of ten, with 10 becoming 0: a sum of 27
    ''' gives 30 - 27 = 3, a sum of 30 gives 40 - 30 = 10, hence 0. The digit is read at vPosDig of
    ''' the number without the inserted zero.
    ''' </summary>
    Function IE_Rotina_A(ByVal vInscTmp As String, ByVal vUF As String, ByVal vPeso As String, ByVal vPosDig As Integer, ByRef vMSG As String) As Boolean
        Dim tI As Integer
        Dim tDig As Integer
        Dim tInscTmp As String
        Dim tSoma As Integer
        Dim tSomaP As String
        tSoma = 0
        tSomaP = ""
        tInscTmp = Mid(vInscTmp, 1, 3) & "0" & Mid(vInscTmp, 4)
        For tI = 1 To Len(vPeso)
            tSomaP = tSomaP & Trim(Val(Mid(tInscTmp, tI, 1)) * Val(Mid(vPeso, tI, 1)))
        Next
        For tI = 1 To Len(tSomaP)
            tSoma = tSoma + Val(Mid(tSomaP, tI, 1))
        Next
        tDig = (Int(tSoma / 10) + 1) * 10
        tDig = tDig - tSoma
        If tDig = 10 Then
            tDig = 0
        End If
        If tDig <> Val(Mid(vInscTmp, vPosDig, 1)) Then
            vMSG = "A Inscrição Estadual está incorreta [" & vUF & "]"
            IE_Rotina_A = False
        Else
            IE_Rotina_A = True
        End If
    End Function

    ''' <summary>
    ''' Generic weighted modulus check. Each digit is multiplied by the weight at the same position
    ''' ("X" = 10, "Y" = 11, "0" leaves the digit out); the weight count decides how many digits
    ''' enter the sum, and positions past the end of the number read as 0. vFator_p is added to the
    ''' sum, and the check digit is vMD minus the remainder, with 10 becoming 0 and a full vMD
    ''' (remainder 0) becoming vFator_f.
    ''' </summary>
    Function IE_Rotina_E(ByVal vInscTmp As String, ByVal vUF As String, ByVal vPeso As String, ByVal vPosDig As Integer, ByVal vFator_p As Integer, _
                              ByVal vFator_f As Integer, ByVal vMD As Integer, ByRef vMSG As String) As Boolean
        ' vMSG = MSG de erro.

        Dim tI As Integer
        Dim tDig As Integer
        Dim tSoma As Integer
        Dim tSomaP As String

        tSoma = 0
        tSomaP = ""

        For tI = 1 To Len(vPeso)
            If Mid(vPeso, tI, 1) = "X" Then
                tSoma = tSoma + Val(Mid(vInscTmp, tI, 1)) * 10
            ElseIf Mid(vPeso, tI, 1) = "Y" Then
                tSoma = tSoma + Val(Mid(vInscTmp, tI, 1)) * 11
            Else
                tSoma = tSoma + Val(Mid(vInscTmp, tI, 1)) * Val(Mid(vPeso, tI, 1))
            End If
        Next
        tSoma = tSoma + vFator_p
        ' Example: "123456789" with weights "98765432" sums 9 + 16 + 21 + 24 + 25 + 24 + 21 + 16 =
        ' 156; 156 Mod 11 = 2 and 11 - 2 = 9, which matches digit 9.
        tDig = tSoma Mod vMD
        tDig = vMD - tDig
        ' Order matters: with modulus 11 a remainder of 1 yields 10 and becomes 0 here, while a
        ' remainder of 0 yields 11 and is handled next; with modulus 10 a remainder of 0 yields
        ' 10, which this step turns into 0 before the vFator_f test can see it.
        If tDig = 10 Then
            tDig = 0
        End If
        If tDig = vMD Then
            tDig = vFator_f
        End If
        ' The digit is read from the same string used for the sum, which is why weight strings
        ' hold 0 at check-digit positions not yet covered.
        If tDig <> Val(Mid(vInscTmp, vPosDig, 1)) Then
            vMSG = "A Inscrição Estadual está incorreta [" & vUF & "]"
            IE_Rotina_E = False
        Else
            IE_Rotina_E = True
        End If
    End Function

    ''' <summary>
    ''' Checks the 9-digit PE form, which has two check digits. Digit 8 comes from the first 7
    ''' digits with weights 8 to 2, and digit 9 from the first 8, including digit 8, with weights 9
    ''' to 2. For both, a remainder of 0 or 1 expects 0 and any other remainder r expects 11 - r, so
    ''' a remainder of 4 expects 7; the first mismatch stops the check.
    ''' </summary>
    Function IE_Rotina_PE(ByVal vInscTmp As String, ByVal vUF As String, ByRef vMSG As String) As Boolean
        Dim tI As Integer
        Dim tDig As Integer
        Dim tSoma As Integer
        Dim tSomaP As String
        Dim tPeso As String

        tSoma = 0
        tSomaP = ""

        ' Calculo do penúltimo digíto
        tPeso = ""
        tSoma = 0
        tPeso = "8765432"
        For tI = 1 To Len(tPeso)
            tSoma = tSoma + Val(Mid(vInscTmp, tI, 1)) * Val(Mid(tPeso, tI, 1))
        Next
        tDig = tSoma Mod 11

        If tDig = 1 Or tDig = 0 Then
            tDig = 0
        Else
            tDig = 11 - tDig
        End If

        If tDig <> Val(Mid(vInscTmp, 8, 1)) Then
            vMSG = "A Inscrição Estadual está incorreta [" & vUF & "]"
            IE_Rotina_PE = False
            Exit Function
        End If

        ' Calculo do último digíto
        tSoma = 0
        tPeso = "98765432"
        For tI = 1 To Len(tPeso)
            tSoma = tSoma + Val(Mid(vInscTmp, tI, 1)) * Val(Mid(tPeso, tI, 1))
        Next
        tDig = tSoma Mod 11
        If tDig = 1 Or tDig = 0 Then
            tDig = 0
        Else
            tDig = 11 - tDig
        End If

        If tDig <> Val(Mid(vInscTmp, 9, 1)) Then
            vMSG = "A Inscrição Estadual está incorreta [" & vUF & "]"
            IE_Rotina_PE = False
            Exit Function
        End If

        IE_Rotina_PE = True
    End Function
    ''' <summary>
    ''' The check digit is the weighted sum's remainder itself, not subtracted from vMD, with 10
    ''' becoming 0; "X" counts as weight 10. Example with modulus 11: a sum of 123 leaves 123 - 121
    ''' = 2, so digit 2 is expected.
    ''' </summary>
    Function IE_Rotina_D(ByVal vInscTmp As String, ByVal vUF As String, ByVal vPeso As String, ByVal vPosDig As Integer, ByVal vMD As Integer, ByRef vMSG As String) As Boolean
        Dim tI As Integer
        Dim tDig As Integer
        Dim tSoma As Integer
        Dim tSomaP As String

        ' vMSG = MSG de erro.
        tSoma = 0
        tSomaP = ""

        tSoma = 0
        For tI = 1 To Len(vPeso)
            If Mid(vPeso, tI, 1) = "X" Then
                tSoma = tSoma + Val(Mid(vInscTmp, tI, 1)) * 10
            Else
                tSoma = tSoma + Val(Mid(vInscTmp, tI, 1)) * Val(Mid(vPeso, tI, 1))
            End If
        Next
        tDig = tSoma Mod vMD
        If tDig = 10 Then
            tDig = 0
        End If
        If tDig <> Val(Mid(vInscTmp, vPosDig, 1)) Then
            vMSG = "A Inscrição Estadual está incorreta [" & vUF & "]"
            IE_Rotina_D = False
        Else
            IE_Rotina_D = True
        End If
    End Function

    ''' <summary>
    ''' Works like IE_Rotina_D, but the sum is multiplied by 10 before the remainder is taken.
    ''' Example: a sum of 100 becomes 1000; 1000 Mod 11 = 10 (1000 - 990), which turns into 0.
    ''' </summary>
    Function IE_Rotina_BD(ByVal vInscTmp As String, ByVal vUF As String, ByVal vPeso As String, ByVal vPosDig As Integer, ByVal vMD As Integer, ByRef vMSG As String) As Boolean
        Dim tI As Integer
        Dim tDig As Integer
        Dim tSoma As Integer
        Dim tSomaP As String

        tSoma = 0
        tSomaP = ""

        tSoma = 0
        For tI = 1 To Len(vPeso)
            If Mid(vPeso, tI, 1) = "X" Then
                tSoma = tSoma + Val(Mid(vInscTmp, tI, 1)) * 10
            Else
                tSoma = tSoma + Val(Mid(vInscTmp, tI, 1)) * Val(Mid(vPeso, tI, 1))
            End If
        Next
        tSoma = tSoma * 10
        tDig = tSoma Mod vMD
        If tDig = 10 Then
            tDig = 0
        End If
        If tDig <> Val(Mid(vInscTmp, vPosDig, 1)) Then
            vMSG = "A Inscrição Estadual está incorreta [" & vUF & "]"
            IE_Rotina_BD = False
        Else
            IE_Rotina_BD = True
        End If
    End Function
    ''' <summary>
    ''' Keeps only the characters "0" to "9", in their order: "12.345/678-9" gives "123456789".
    ''' </summary>
    Function gFunRetornaNumero(ByVal rsValor As String) As String
        Dim nI As Long
        Dim tTmp As String
        tTmp = ""
        For nI = 1 To Len(rsValor)
            If Asc(Mid(rsValor, nI, 1)) <= Asc("9") And Asc(Mid(rsValor, nI, 1)) >= Asc("0") Then
                tTmp = tTmp + Mid(rsValor, nI, 1)
            End If
        Next
        gFunRetornaNumero = tTmp
    End Function

    ''' <summary>
    ''' Keeps only ASCII letters and digits; spaces, punctuation and accented letters are dropped,
    ''' as their character codes fall outside the three ranges.
    ''' </summary>
    Function gFunRetornaAlphaNum(ByVal rsValor As String) As String
        Dim nI As Long
        Dim tTmp As String
        tTmp = ""
        For nI = 1 To Len(rsValor)
            If (Asc(Mid(rsValor, nI, 1)) <= Asc("9") And Asc(Mid(rsValor, nI, 1)) >= Asc("0")) Or _
                (Asc(Mid(rsValor, nI, 1)) <= Asc("Z") And Asc(Mid(rsValor, nI, 1)) >= Asc("A")) Or _
                (Asc(Mid(rsValor, nI, 1)) <= Asc("z") And Asc(Mid(rsValor, nI, 1)) >= Asc("a")) Then
                tTmp = tTmp + Mid(rsValor, nI, 1)
            End If
        Next
        gFunRetornaAlphaNum = tTmp
    End Function

    ''' <summary>
    ''' Returns the text before the first "/" found at position 6 or later; a slash within the first
    ''' five characters is not treated as a separator, and text without one comes back whole.
    ''' Example: "3333-4444/5555-6666" gives "3333-4444".
    ''' </summary>
    Function gFunRetorna1Fone(ByVal rsValor As String) As String
        Dim nI As Long
        For nI = 6 To Len(rsValor)
            If Mid(rsValor, nI, 1) = "/" Then
                gFunRetorna1Fone = Mid(rsValor, 1, nI - 1)
                Exit Function
            End If
        Next
        gFunRetorna1Fone = rsValor
    End Function


    ''' <summary>
    ''' Expects a fixed dd/mm/yyyy layout: the day in characters 1 to 2 must be 1 to 31, the month
    ''' in 4 to 5 must be 1 to 12, and the year in 7 to 10 must be 1900 to 2100. Val returns 0 for
    ''' non-numeric slices, which fail the ranges.
    ''' </summary>
    Function mFunValidaData(ByVal vTexto As String) As Boolean
        ' ######## Objetivo:
        ' #          Faz a validação de uma data, efetuando críticas no
        ' #          tamanho da data, na consistência do dia, mês e ano.
        ' ############ Parâmetros:
        ' #      Entrada:
        ' #          vTexto = Texto que contém a data;
        'verifica dia
        If Val(Mid(vTexto, 1, 2)) < 1 Or Val(Mid(vTexto, 1, 2)) > 31 Then
            'dia inválido
            mFunValidaData = False
            Exit Function
        End If

        'verifica mês
        If Val(Mid(vTexto, 4, 2)) < 1 Or Val(Mid(vTexto, 4, 2)) > 12 Then
            '' Mês Inválido
            mFunValidaData = False
            Exit Function
        End If

        ' verifica o ano
        If Val(Mid(vTexto, 7, 4)) < 1900 Or Val(Mid(vTexto, 7, 4)) > 2100 Then
            mFunValidaData = False
            Exit Function
        End If

        ' IsDate parses the whole text with the current culture and rejects combinations such as
        ' "31/02/2020" that pass the range checks above.
        If Not IsDate(vTexto) Then
            mFunValidaData = False
        Else
            mFunValidaData = True
        End If

    End Function

    ''' <summary>
    ''' Shortens a full name to its first word plus the last later word longer than two characters,
    ''' both lower case with a capital initial; for "MARIA DA SILVA" that is "Maria Silva". A
    ''' single-word name returns only that word. The loop relies on gFunPegaPalDelimitado returning
    ''' successive words of vNome and finally an empty string.
    ''' </summary>
    Function gFunAbrevNome(ByVal vNome As String) As String
        Dim tNome As String
        Dim tPal As String
        Dim tMail As String

        If Trim(vNome) = "" Then
            gFunAbrevNome = ""
            Exit Function
        End If

        vNome = Trim(vNome)
        tPal = gFunPegaPalDelimitado(vNome, " ")
        tNome = LCase(tPal)
        Mid(tNome, 1, 1) = UCase(Mid(tNome, 1, 1))

        tMail = ""
        tPal = gFunPegaPalDelimitado(vNome, " ")
        Do While tPal <> ""
            ' Words of two characters or fewer never become the second part; a later qualifying
            ' word replaces an earlier one.
            If Len(Trim(tPal)) > 2 Then
                tMail = Trim(tPal)
                tMail = LCase(tMail)
                Mid(tMail, 1, 1) = UCase(Mid(tMail, 1, 1))
            End If

            tPal = gFunPegaPalDelimitado(vNome, " ")
        Loop

        ' Trim drops the joining space when no second word was found.
        gFunAbrevNome = Trim(tNome + " " + tMail)
    End Function

    ''' <summary>
    ''' Rewrites a name word by word: words longer than two characters get a capital initial and a
    ''' lower-case rest, shorter ones go fully lower case, and all are joined with single spaces, so
    ''' "JOAO DA SILVA" becomes "Joao da Silva". The loop stops at the first empty word returned by
    ''' gFunPegaPalDelimitado.
    ''' </summary>
    Function gFunLowCaseNome(ByVal vNome As String) As String
        Dim tPal As String

        If Trim(vNome) = "" Then
            gFunLowCaseNome = ""
            Exit Function
        End If

        Dim tNome As String
        tNome = ""
        tPal = gFunPegaPalDelimitado(vNome, " ")
        Do While tPal <> ""
            If Len(Trim(tPal)) > 2 Then
                tPal = Trim(tPal)
                tPal = LCase(tPal)
                Mid(tPal, 1, 1) = UCase(Mid(tPal, 1, 1))
            Else
                tPal = LCase(tPal)
            End If

            tNome = tNome + " " + tPal

            tPal = gFunPegaPalDelimitado(vNome, " ")
        Loop
        gFunLowCaseNome = Trim(tNome)
    End Function


    ''' <summary>
    ''' Maps a numeric code to a three-level folder path under vPref: the code is padded to eight
    ''' digits and its first three pairs name the levels, so 12345678 gives vPref &amp; "12\34\56".
    ''' The last two digits are not part of the path, so codes differing only there share a folder.
    ''' With vCriaDir each missing level is created in order, parent first.
    ''' </summary>
    Function gFunSubDirExt(ByVal vPref As String, ByVal vCodArq As Int64, ByVal vCriaDir As Boolean) As String
        Dim tCod As String
        Dim tDir As String
        ' Codes longer than eight digits are not padded, and only their first six digits reach the
        ' path.
        tCod = Format(vCodArq, "00000000")
        ' vPref is joined without a separator, so it must already end with one for the first level
        ' to sit inside it.
        tDir = vPref & Mid(tCod, 1, 2)
        ' On Error Resume Next makes a failing Exists or CreateDirectory call move on to the next
        ' statement, so the path is returned even when a folder could not be created.
        On Error Resume Next
        If Directory.Exists(tDir) = False And vCriaDir = True Then
            Directory.CreateDirectory(tDir)
        End If
        tDir = tDir & "\" & Mid(tCod, 3, 2)
        If Directory.Exists(tDir) = False And vCriaDir = True Then
            Directory.CreateDirectory(tDir)
        End If
        tDir = tDir & "\" & Mid(tCod, 5, 2)
        If Directory.Exists(tDir) = False And vCriaDir = True Then
            Directory.CreateDirectory(tDir)
        End If
        gFunSubDirExt = tDir
    End Function

    ''' <summary>
    ''' Builds the same three levels as gFunSubDirExt from the same code, with "/" separators and no
    ''' folder creation; the two layouts must be changed together to keep pointing at the same
    ''' place.
    ''' </summary>
    Function gFunSubDirExtURL(ByVal vPref As String, ByVal vCodArq As Int64) As String
        Dim tCod As String
        Dim tDir As String
        tCod = Format(vCodArq, "00000000")
        tDir = vPref & Mid(tCod, 1, 2)
        tDir = tDir & "/" & Mid(tCod, 3, 2)
        tDir = tDir & "/" & Mid(tCod, 5, 2)

        gFunSubDirExtURL = tDir
    End Function

    ''' <summary>
    ''' Computes a modulus-10 check digit: from the rightmost digit leftwards the weights alternate
    ''' 2, 1, 2, products of 10 or more contribute the sum of their two digits, and the digit is 10
    ''' minus the total's remainder. Example: "79": 9 * 2 = 18 counts 1 + 8 = 9, 7 * 1 = 7, total
    ''' 16, remainder 6, digit 4.
    ''' </summary>
    Function gFunDigVerMod10(ByVal vNum As String) As String
        Dim tI As Integer
        Dim tPeso As Integer
        Dim tPos As String
        Dim tDig As Integer
        Dim tSoma As Integer

        tPeso = 2
        For tI = Len(vNum) To 1 Step -1
            If tPeso * Val(Mid(vNum, tI, 1)) >= 10 Then
                tPos = Format(tPeso * Val(Mid(vNum, tI, 1)), "00")
                tSoma = tSoma + Val(Mid(tPos, 1, 1)) + Val(Mid(tPos, 2, 1))

            Else
                tSoma = tSoma + tPeso * Val(Mid(vNum, tI, 1))
            End If
            If tPeso = 2 Then
                tPeso = 1
            Else
                tPeso = 2
            End If
        Next

        ' tSoma starts at 0 as an unassigned Integer; a total that is a multiple of ten gives 10 -
        ' 0 = 10, which becomes "0".
        tDig = tSoma Mod 10
        tDig = 10 - tDig
        If tDig = 10 Then
            tDig = 0
        End If

        gFunDigVerMod10 = Format(tDig, "0")
    End Function
    Public Function EmailAddressCheck( _
        ByVal emailAddress As String) _
        As Boolean
        ' Any exception, such as Regex.Match throwing on a null input, is swallowed and the
        ' function returns its default of False.
        Try
            Dim pattern As String
            Dim emailAddressMatch As Match

            pattern = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
            emailAddressMatch = Regex.Match(emailAddress, pattern)
            If emailAddressMatch.Success Then
                EmailAddressCheck = True
            Else
                EmailAddressCheck = False
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' GZip-compresses a file into a new file beside it named with ".gz" appended, replacing any
    ''' existing file of that name; hidden files and files with the ".gz" extension are skipped.
    ''' Both streams are closed by the Using blocks.
    ''' </summary>
    Public Sub Compress(ByVal fi As FileInfo)
        Using inFile As FileStream = fi.OpenRead()
            ' File.GetAttributes reads the attributes from disk, and masking with Hidden isolates
            ' that single flag.
            If (File.GetAttributes(fi.FullName) And FileAttributes.Hidden) <> FileAttributes.Hidden And _
                fi.Extension <> ".gz" Then
                Using outFile As FileStream = File.Create(fi.FullName + ".gz")
                    Using Compress As GZipStream = New GZipStream(outFile, CompressionMode.Compress)
                        inFile.CopyTo(Compress)
                        Console.WriteLine("Compressed {0} from {1} to {2} bytes.", fi.Name, fi.Length.ToString(), outFile.Length.ToString())
                    End Using
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Decompresses a GZip file into a file named like it minus its last extension, so
    ''' "data.txt.gz" becomes "data.txt"; File.Create replaces any existing file of that name.
    ''' </summary>
    Public Sub Decompress(ByVal fi As FileInfo)
        Using inFile As FileStream = fi.OpenRead()
            Dim curFile As String = fi.FullName
            ' Removes as many characters as the extension has, dot included, whatever that
            ' extension is.
            Dim origName As String = curFile.Remove(curFile.Length - fi.Extension.Length)
            Using outFile As FileStream = File.Create(origName)
                Using Decompress As GZipStream = New GZipStream(inFile, CompressionMode.Decompress)
                    Decompress.CopyTo(outFile)
                    Console.WriteLine("Decompressed: {0}", fi.Name)
                End Using
            End Using
        End Using
    End Sub

End Module
