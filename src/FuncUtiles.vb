' Gathers shared helpers that the program's forms call one at a time: keystroke filters for number
' and code boxes, check-digit tests for tax, bank, card and barcode numbers, Spanish number words,
' a digit-to-letter price code and its inverse, image and Base64 conversion, grid export to Excel,
' CSV and XML, import from CSV, Excel and DBF files, dialogs, date ranges and mail wrappers. The
' three culture fields feed the decimal filter, the number words and the price code. The Excel
' interop export runs CreateExcel, then AddTexto and AddGrid for each grid, then SaveExcel, and
' these steps share the Excel objects and the progress form through ByRef arguments. Option
' Compare Text makes every = and Select Case on strings in this file ignore case.
Option Compare Text
Imports System.ComponentModel
Imports System.IO
Imports System.Globalization
Imports Telerik.WinControls.UI
Imports OfficeOpenXml
Imports System.Drawing.Imaging
Imports System.Text
Imports Ionic.Zip
Imports modFunciones.Cybele.Thinfinity
Imports System.Net.Mail
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
''' <summary>
''' Shared helpers for the desktop forms: document and bank number checks, numbers in words,
''' price codes, images, files and mail. Every member is Shared except MostrarDatExcel.
''' </summary>
Public Class FuncUtiles
    ''' <summary>
    ''' Read from the current culture only once, when the class is first used, so a culture change
    ''' made later in the run is not seen here. With a culture that writes 1.234,56, DecSep is ","
    ''' and MilSep is "."; SignoNegativo lets the filters find the minus sign in the culture's own
    ''' form.
    ''' </summary>
    Public Shared DecSep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    Public Shared MilSep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
    Public Shared SignoNegativo As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NegativeSign

    ''' <summary>
    ''' Widens only the drop-down part, not the box, to fit the item text with the most characters
    ''' plus 30 pixels of room; an empty list leaves the width alone. Items are measured through
    ''' GetItemText, so a bound list uses its display member.
    ''' </summary>
    Public Shared Sub cbxAjustaAncho(ByVal cbx As ComboBox)
        If cbx.Items.Count > 0 Then
            With cbx
                ' Sorting is by character count, so the item picked is the longest one, which is
                ' not always the widest once drawn in a proportional font.
                Dim lstDescripciones = (From i In cbx.Items Select cbx.GetItemText(i)).OrderByDescending(Function(descripcion As String)
                                                                                                              Return descripcion.Length
                                                                                                          End Function)
                If lstDescripciones.Count > 0 Then
                    Dim maxDescrip = lstDescripciones.First
                    .DropDownWidth = getAnchoString(maxDescrip, .Font) + 30
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Telerik counterpart of cbxAjustaAncho: the same longest-text width goes to the list's own
    ''' drop-down and, when one exists, to its auto-complete suggestion list.
    ''' </summary>
    Public Shared Sub cbxAjustaAnchoLista(ByVal cbx As RadDropDownList)
        If cbx.Items.Count > 0 Then
            With cbx
                Dim lstDescripciones = (From i In .Items Select i.Text).OrderByDescending(Function(descripcion As String)
                                                                                             Return descripcion.Length
                                                                                         End Function)
                If lstDescripciones.Count > 0 Then
                    Dim maxDescrip = lstDescripciones.First
                    Dim nuevoAncho = getAnchoString(maxDescrip, cbx.Font) + 30
                    cbx.DropDownListElement.DropDownWidth = nuevoAncho
                    ' Any error while reaching the suggestion list is ignored, so the main
                    ' drop-down keeps its new width either way.
                    Try
                        If cbx.DropDownListElement.AutoCompleteSuggest IsNot Nothing Then
                            cbx.DropDownListElement.AutoCompleteSuggest.DropDownList.DropDownWidth = nuevoAncho
                        End If
                    Catch ex As Exception

                    End Try
                    ' Turns on resizing of the open drop-down by the user.
                    cbx.DropDownSizingMode = SizingMode.UpDownAndRightBottom
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Shows a comma-separated list of option values as check boxes and ticks each value that obj
    ''' reports as set for nombreAdicional. obj is late bound: it must have a hasAdicional(name,
    ''' value) member that returns a Boolean. An empty or blank list, a Nothing list or any error
    ''' hides the control instead.
    ''' </summary>
    Public Shared Sub CargarCheckAdicionales(ByVal nombreAdicional As String, ByVal valoresAdicionales As String, ByRef chkLB As CheckedListBox, ByVal obj As Object)
        Try
            If valoresAdicionales.Trim.Length > 0 Then
                With chkLB
                    ' Values are not trimmed, so "a, b" yields the items "a" and " b", and the
                    ' space is passed on to hasAdicional.
                    .DataSource = valoresAdicionales.Split(",").ToList
                    .Visible = True
                    For i As Integer = 0 To .Items.Count - 1
                        .SetItemChecked(i, obj.hasAdicional(nombreAdicional, .Items(i)))
                    Next
                End With
            Else
                chkLB.Visible = False
            End If
        Catch ex As Exception
            chkLB.Visible = False
        End Try
    End Sub
    ''' <summary>
    ''' Checks every item; items already checked stay checked.
    ''' </summary>
    Public Shared Sub SeleccionarTodosRadCombobox(ByRef comboBoxRad As RadCheckedDropDownList)
        With comboBoxRad
            For i = 0 To .Items.Count - 1
                comboBoxRad.Items(i).Checked = True
            Next
        End With
    End Sub

    ''' <summary>
    ''' Checks only the first item whose Value equals value and leaves the others as they are; with
    ''' no match nothing changes.
    ''' </summary>
    Public Shared Sub SeleccionarValueRadComboBox(ByRef comboBoxRad As RadCheckedDropDownList, ByVal value As Integer)
        With comboBoxRad
            For i = 0 To .Items.Count - 1
                If CType(comboBoxRad.Items(i), Telerik.WinControls.UI.RadListDataItem).Value = value Then
                    comboBoxRad.Items(i).Checked = True
                    Exit For
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns the MD5 digest of the text as 32 lower-case hex digits, two per byte.
    ''' </summary>
    Public Shared Function generarMD5(ByVal sCadena As String) As String

        'creamos los objetos
        Dim md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create
        ' Encoding.Default depends on the runtime and the machine's settings, so only plain ASCII
        ' text is sure to hash the same on every machine.
        Dim b As Byte() = System.Text.Encoding.Default.GetBytes(sCadena)
        Dim sb As New System.Text.StringBuilder

        'codificamos
        b = md5.ComputeHash(b)

        'insertamos al cadena devuelta
        For x = 0 To b.Length - 1
            sb.Append(b(x).ToString("x2"))
        Next
        'devolvemos en minusculas
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Splits Total into CantidadCuo installments rounded to cents and gives the first one the
    ''' rounding remainder, so the first plus CantidadCuo − 1 rounded installments add up to Total.
    ''' Example: 100 in 3 gives 33.33 + 100 − 99.99 = 33.34 for the first and 33.33 for each of the
    ''' other two. A count of zero throws DivideByZeroException, as Decimal division does.
    ''' </summary>
    Public Shared Function PrimerCuota(ByVal Total As Decimal, ByVal CantidadCuo As Decimal) As Decimal
        Return Math.Round(Total / CantidadCuo, 2) + Total - Math.Round(Total / CantidadCuo, 2) * CantidadCuo
    End Function

    ''' <summary>
    ''' Measures the text as drawn with the font, in pixels unless another unit is asked for. The
    ''' 1×1 bitmap only supplies a Graphics to measure with; MeasureString adds a little padding
    ''' around the text.
    ''' </summary>
    Public Shared Function getAnchoString(ByVal str As String, ByVal fuente As Font, Optional ByVal unidadMedida As GraphicsUnit = GraphicsUnit.Pixel) As Single
        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
            g.PageUnit = unidadMedida

            Return g.MeasureString(str, fuente).Width
        End Using

    End Function

    ''' <summary>
    ''' Accepts exactly 4 characters, a hyphen and 8 characters, where both parts pass IsNumeric, as
    ''' in "0001-00001234". A Nothing value throws. AndAlso keeps Substring from running on short
    ''' text, and Left and Right never throw on short text.
    ''' </summary>
    Public Shared Function FacturaNroValido(ByVal NroFc As String) As Boolean

        If NroFc.Length = 13 AndAlso NroFc.Substring(4, 1) = "-" _
            And IsNumeric(Left(NroFc, 4)) And IsNumeric(Right(NroFc, 8)) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Applies the same 13-character pattern test as FacturaNroValido.
    ''' </summary>
    Public Shared Function ReciboNroValido(ByVal NroRecibo As String) As Boolean

        If NroRecibo.Length = 13 AndAlso NroRecibo.Substring(4, 1) = "-" _
            And IsNumeric(Left(NroRecibo, 4)) And IsNumeric(Right(NroRecibo, 8)) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Checks an 11-digit tax number, with or without hyphens, by its modulo 11 check digit: the
    ''' first ten digits are weighted 5,4,3,2,7,6,5,4,3,2, the last by 1, and the total must be a
    ''' multiple of 11. Example: 20-12345678-6 gives 10+0+3+4+21+24+25+24+21+16 = 148, plus 6 = 154
    ''' = 14 × 11, so it is valid.
    ''' </summary>
    Public Shared Function CuitValido(ByVal cuit As String) As Boolean

        Dim suma As Integer = 0

        'Remover los signos de ingreso e espacios
        cuit = cuit.Replace("-", "")
        cuit = cuit.Trim()

        ' Only hyphens and outer spaces are removed, so inner spaces make the length test or
        ' IsNumeric reject the text.
        If cuit.Length <> 11 Then
            Return False
        ElseIf Not IsNumeric(cuit) Then
            Return False
        Else
            suma = suma + (CType(cuit.Substring(0, 1), Integer) * 5)
            suma = suma + (CType(cuit.Substring(1, 1), Integer) * 4)
            suma = suma + (CType(cuit.Substring(2, 1), Integer) * 3)
            suma = suma + (CType(cuit.Substring(3, 1), Integer) * 2)
            suma = suma + (CType(cuit.Substring(4, 1), Integer) * 7)
            suma = suma + (CType(cuit.Substring(5, 1), Integer) * 6)
            suma = suma + (CType(cuit.Substring(6, 1), Integer) * 5)
            suma = suma + (CType(cuit.Substring(7, 1), Integer) * 4)
            suma = suma + (CType(cuit.Substring(8, 1), Integer) * 3)
            suma = suma + (CType(cuit.Substring(9, 1), Integer) * 2)
            suma = suma + (CType(cuit.Substring(10, 1), Integer) * 1)

            ' Comparing suma / 11 with its rounded value is a divisibility test: it holds only
            ' when suma Mod 11 is 0.
            If ((suma / 11) = Math.Round(suma / 11, 0)) Then
                Return True
            Else
                Return False
            End If


        End If

    End Function

    ''' <summary>
    ''' Checks a 22-digit bank key made of two blocks, each closed by a check digit: digits 1–7 with
    ''' check digit 8, and digits 9–21 with check digit 22. Each block is weighted from its last
    ''' digit leftwards with 3, 1, 7, 9 repeating, and the check digit is (10 − sum Mod 10) Mod 10.
    ''' CalcularCbu builds keys in this same layout.
    ''' </summary>
    Public Shared Function CbuValido(ByVal cbu As String) As Boolean
        ' Only the first four slots are used, through j Mod 4; the fifth stays 0.
        Dim mult() As Integer = New Integer(4) {}
        mult(0) = 3
        mult(1) = 1
        mult(2) = 7
        mult(3) = 9

        If Len(cbu) <> 22 Then
            Return False
        ElseIf Not IsNumeric(cbu) Then
            Return False
        Else


            Dim i As Integer
            Dim j As Integer

            Dim suma As Integer = 0
            j = 0
            ' Walks digits 7 down to 1. Example block 1234567: 7×3 + 6×1 + 5×7 + 4×9 + 3×3 + 2×1 +
            ' 1×7 = 116, so digit 8 must be (10 − 6) Mod 10 = 4.
            For i = 7 To 1 Step -1
                ' Mid returns a one-character string; the multiplication converts it to a number
                ' at run time.
                suma += Mid(cbu, i, 1) * mult(j Mod 4)
                j += 1
            Next
            ' The outer Mod 10 turns a sum ending in 0 into check digit 0 instead of 10.
            Dim dv As Integer = (10 - suma Mod 10) Mod 10
            If Val(Mid(cbu, 8, 1)) <> dv Then
                Return False
            Else
                suma = 0
                j = 0
                ' Second block: the 13 digits 9 to 21, weighted the same way from digit 21
                ' leftwards and checked against digit 22.
                For i = 21 To 9 Step -1
                    suma += Mid(cbu, i, 1) * mult(j Mod 4)
                    j += 1
                Next
                dv = (10 - suma Mod 10) Mod 10
                If Val(Mid(cbu, 22, 1)) <> dv Then
                    Return False
                Else
                    Return True
                End If
            End If
        End If


    End Function

    ''' <summary>
    ''' Checks a tax number written as base, hyphen and check digit, such as "1234567-9", by
    ''' recomputing the modulo 11 digit of the base. Spaces are removed first; any exception, such
    ''' as a non-digit after the hyphen, gives False.
    ''' </summary>
    Public Shared Function RUCValido(ByVal ruc As String) As Boolean
        Try
            ruc = ruc.Replace(" ", String.Empty)

            Dim digitoVer As Integer = 0

            ' Only the first character after the first hyphen is read as the check digit, and the
            ' base is everything before that hyphen. Text without a hyphen keeps digitoVer at 0,
            ' so it passes only when its own computed digit is 0.
            If ruc.Contains("-") Then
                If ruc.Last <> "-" Then
                    digitoVer = Integer.Parse(ruc.Substring(ruc.IndexOf("-") + 1, 1))
                Else
                    Return False
                End If
                ruc = ruc.Substring(0, ruc.IndexOf("-"))
            End If

            Dim digit As Integer = GetDigitoVerificador(ruc)

            Return digitoVer = digit

        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Uses modulus 11, the one RUCValido checks against.
    ''' </summary>
    Public Shared Function GetDigitoVerificador(ByVal ruc As String) As Integer
        Return GetDigitoVerificador(ruc, 11)
    End Function
    ''' <summary>
    ''' Weights the digits from the right with 2, 3, … up to base, then starts over at 2, and turns
    ''' the remainder into the digit: base − remainder, or 0 when the remainder is 0 or 1. Example
    ''' with base 11 and "1234567": reversed 7654321 gives 14+18+20+20+18+14+8 = 112, 112 Mod 11 =
    ''' 2, digit 11 − 2 = 9.
    ''' </summary>
    Public Shared Function GetDigitoVerificador(ByVal ruc As String, ByVal base As Integer) As Integer
        Dim k As Integer = 2
        Dim total As Integer = 0

        ' Letters and other signs are first replaced by their character codes, so they take part
        ' as extra digits.
        Dim ruc_reverse As String = InvertirCadena(EliminarNoDigitos(ruc))
        For Each c As Char In ruc_reverse
            If k > base Then
                k = 2
            End If
            ' Subtracting the code of "0" turns each digit character into its value 0–9.
            total += (Convert.ToInt32(c) - Asc("0"c)) * k

            k += 1
        Next

        Dim digit As Integer = (total Mod base)

        ' Remainders 0 and 1 both map to 0, which keeps the result a single digit for base 11,
        ' where 11 − 0 and 11 − 1 would need two.
        If digit > 1 Then
            Return (base - digit)
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Returns the characters in reverse order, so the weighting in GetDigitoVerificador can start
    ''' at the last digit.
    ''' </summary>
    Protected Shared Function InvertirCadena(ByVal ruc As String) As String
        Dim c() As Char = ruc.ToCharArray()
        Array.Reverse(c)
        Return New String(c)
    End Function
    ''' <summary>
    ''' Keeps digits and replaces every other character by its character code written in decimal, so
    ''' "A1" becomes "651".
    ''' </summary>
    Protected Shared Function EliminarNoDigitos(ByVal ruc As String) As String
        Dim res As String = ""
        For Each c As Char In ruc
            If Char.IsDigit(c) Then
                res += c

            Else
                res &= CDbl(Asc(c))
            End If
        Next c
        Return res
    End Function

    ''' <summary>
    ''' Builds the 22-digit key that CbuValido accepts from a 3-digit bank code, a 4-digit branch
    ''' and a 10- to 13-digit account number; any other length or a non-numeric part gives "".
    ''' Layout: bank + branch + check digit, then the account padded to 13 with leading zeros +
    ''' check digit, 3+4+1+13+1 characters.
    ''' </summary>
    Public Shared Function CalcularCbu(ByVal bco As String, ByVal sucursal As String, ByVal nroCuenta As String) As String
        Dim mult() As Integer = New Integer(4) {}
        mult(0) = 3
        mult(1) = 1
        mult(2) = 7
        mult(3) = 9

        ' Or evaluates every test, so a Nothing argument throws instead of returning "".
        If bco.Length <> 3 Or sucursal.Length <> 4 Or nroCuenta.Length < 10 Or nroCuenta.Length > 13 Then
            Return ""
        ElseIf Not IsNumeric(bco) Or Not IsNumeric(sucursal) Or Not IsNumeric(nroCuenta) Then
            Return ""
        Else
            ' Padding to 13 makes the account fill the same positions 9 to 21 that CbuValido
            ' checks, so "0123456789" becomes "0000123456789".
            nroCuenta = nroCuenta.PadLeft(13, "0")
            Dim result As String = ""


            Dim i As Integer
            Dim j As Integer

            Dim suma As Integer = 0
            j = 0
            ' Same weighting as the first block in CbuValido; for bank 123 and branch 4567 the sum
            ' is 116 and the check digit 4, giving "12345674".
            For i = 7 To 1 Step -1
                suma += Mid(bco & sucursal, i, 1) * mult(j Mod 4)
                j += 1
            Next
            Dim dv As Integer = (10 - suma Mod 10) Mod 10

            result = (bco & sucursal & dv)


            suma = 0
            j = 0
            ' Second check digit over the 13 padded account digits, weighted from the right with
            ' 3, 1, 7, 9.
            For i = 13 To 1 Step -1
                suma += Mid(nroCuenta, i, 1) * mult(j Mod 4)
                j += 1
            Next
            dv = (10 - suma Mod 10) Mod 10

            result &= (nroCuenta & dv)
            Return result
        End If

    End Function

    ''' <summary>
    ''' Breaks text into lines at spaces. The length test is made against all the text built so
    ''' far, and each break moves the limit to Tam characters past the new line's start, so each
    ''' line holds at most Tam characters besides its trailing space. A word that already holds a
    ''' line break moves the limit the same way from its last break.
    ''' </summary>
    Public Shared Function cutString(ByVal Texto As String, ByVal Tam As Integer) As String

        Dim salida As String = ""
        Dim tamLinea As Integer = Tam

        ' Words are split on single spaces, so two spaces in a row yield an empty word that still
        ' adds a space.
        For Each palabra As String In Texto.Split(" ")

            If palabra.Contains(vbCrLf) Then
                ' A word holding a line break restarts the count: the new limit is the position
                ' just after its last break plus tamLinea, so the text after that break gets a
                ' full line.
                Tam = salida.Length + palabra.LastIndexOf(vbCrLf) + vbCrLf.Length + tamLinea
            End If

            ' Example with Tam 10 and "aaaa bbbb cccc": "aaaa bbbb" is 9 long and fits; adding
            ' "cccc" would make 14, so a break goes in and the limit becomes 12 + 10 = 22, giving
            ' "aaaa bbbb " & vbCrLf & "cccc".
            If (salida & palabra).Length > Tam Then
                salida &= vbCrLf
                Tam = salida.Length + tamLinea
            End If

            salida &= palabra & " "
        Next

        ' Trim drops the last trailing space and also the break put in front when the very first
        ' word is longer than Tam.
        Return salida.Trim()
    End Function

    ''' <summary>
    ''' Cuts text to at most CantidadMaximaCaracteres characters, putting stringFinal inside that
    ''' limit when it fits; a limit of 0 or less, or text that already fits, comes back unchanged.
    ''' Example: "abcdefghij" with 6 and "..." gives "abc...".
    ''' </summary>
    Public Shared Function TruncarTexto(ByVal Texto As String, ByVal CantidadMaximaCaracteres As Integer, Optional ByVal stringFinal As String = "") As String
        If CantidadMaximaCaracteres <= 0 Then
            Return Texto
        End If

        If Texto.Length > CantidadMaximaCaracteres Then

            ' The suffix is used only when its length plus the limit is at most the text's length;
            ' "abcdefg" with 6 and "..." needs 9 > 7, so it is cut plainly to "abcdef".
            If stringFinal.Length + CantidadMaximaCaracteres <= Texto.Length Then
                Return Texto.Substring(0, CantidadMaximaCaracteres - stringFinal.Length) & stringFinal
            Else
                Return Texto.Substring(0, CantidadMaximaCaracteres)
            End If

        Else
            Return Texto
        End If
    End Function
    ''' <summary>
    ''' Replaces only the ten acute vowels, upper and lower case, by plain vowels; ñ, ü and other
    ''' marks stay.
    ''' </summary>
    Public Shared Function Sin_Acentos(ByVal Texto As String) As String
        Dim pos As Integer
        Dim SinAcentos As String = "ÁÉÍÓÚáéíóú"
        Dim Normal As String = "AEIOUaeiou"

        If Len(Texto) = 0 Then Return Texto
        For pos = 1 To Len(SinAcentos)
            ' vbBinaryCompare makes each replacement match the exact character, overriding Option
            ' Compare Text, so "Á" and "á" are each replaced by their own pair.
            Texto = Replace(Texto, Mid$(SinAcentos, pos, 1), Mid$(Normal, pos, 1), , -1, vbBinaryCompare)
        Next pos

        Return Texto

    End Function
    ''' <summary>
    ''' Removes diacritics: decomposition splits a letter such as "ñ" into "n" plus a combining
    ''' mark, the marks are dropped and the rest is recomposed. Symbols, punctuation and digits are
    ''' kept.
    ''' </summary>
    Public Shared Function SinCaracteresEspeciales(ByVal stIn As String) As String
        Dim stFormD As String = stIn.Normalize(NormalizationForm.FormD)
        Dim sb As New StringBuilder()

        For ich As Integer = 0 To stFormD.Length - 1
            Dim uc As UnicodeCategory = CharUnicodeInfo.GetUnicodeCategory(stFormD(ich))
            If uc <> UnicodeCategory.NonSpacingMark Then
                sb.Append(stFormD(ich))
            End If
        Next ich

        Return (sb.ToString().Normalize(NormalizationForm.FormC))
    End Function
    ''' <summary>
    ''' Deletes each character of caracteresInvalidos from the text; the default set is the
    ''' characters Windows does not allow in file names, so "a/b:c" becomes "abc".
    ''' </summary>
    Public Shared Function SinCaracteresInvalidos(ByVal strTexto As String, ByVal Optional caracteresInvalidos As String = """\/:*?<>|") As String

        If Len(strTexto) = 0 Then Return strTexto

        Dim pos As Integer
        For pos = 1 To Len(caracteresInvalidos)
            strTexto = Replace(strTexto, Mid$(caracteresInvalidos, pos, 1), "", , -1, vbTextCompare)
        Next pos

        Return strTexto

    End Function

    ''' <summary>
    ''' Removes emoji and unlisted symbols, then accents, and collapses spaces. Example: "Canción
    ''' ¡nueva! 😀" becomes "Cancion nueva!". Any error gives back the input unchanged; Nothing or
    ''' empty text gives "".
    ''' </summary>
    Public Shared Function CleanAndNormalize(ByVal input As String) As String
        Try
            If String.IsNullOrEmpty(input) Then Return String.Empty
            Return RemoveAccents(RemoveEmoticonsAndSpecialChars(input))
        Catch ex As Exception
            Return input
        End Try
    End Function
    ''' <summary>
    ''' Same accent removal as SinCaracteresEspeciales, with Nothing and empty text returned as ""
    ''' and any error returning the input.
    ''' </summary>
    Public Shared Function RemoveAccents(ByVal input As String) As String
        Try
            If String.IsNullOrEmpty(input) Then Return String.Empty
            Dim normalized = input.Normalize(Text.NormalizationForm.FormD)
            Dim sb As New Text.StringBuilder()
            For Each c As Char In normalized
                If Globalization.CharUnicodeInfo.GetUnicodeCategory(c) <> Globalization.UnicodeCategory.NonSpacingMark Then
                    sb.Append(c)
                End If
            Next
            Return sb.ToString().Normalize(Text.NormalizationForm.FormC)
        Catch ex As Exception
            Return input
        End Try
    End Function
    ''' <summary>
    ''' Works in three passes on UTF-16 text: the listed emoji ranges, written as surrogate pairs,
    ''' are removed; then every character that is not a letter, digit, whitespace or one of . , ; :
    ''' ! ? - _ ( ) [ ] { } ' " is removed; then runs of whitespace become one space and the ends
    ''' are trimmed.
    ''' </summary>
    Public Shared Function RemoveEmoticonsAndSpecialChars(ByVal input As String) As String
        Try
            If String.IsNullOrEmpty(input) Then Return String.Empty
            Dim result = input
            ' Emoticonos Unicode (rangos más comunes)
            Dim emoticonPatterns = {
        "[\u2600-\u27BF]",                    ' Símbolos misceláneos y dingbats
        "[\uD83C][\uDF00-\uDFFF]",            ' Emojis de sistema operativo
        "[\uD83D][\uDC00-\uDE4F]",            ' Emojis de personas
        "[\uD83D][\uDE80-\uDEFF]",            ' Emojis de transporte y mapas
        "[\uD83E][\uDD00-\uDDFF]",            ' Emojis suplementarios
        "[\u2700-\u27BF]",                    ' Dingbats
        "[\uFE00-\uFE0F]",                    ' Variation Selectors
        "[\uD83D][\uDE00-\uDE4F]",            ' Emoticonos de caras
        "[\uD83C][\uDF00-\uDFFF]|[\uD83D][\uDC00-\uDDFF]", ' Símbolos y pictogramas diversos
        "[\uD83D][\uDE80-\uDEFF]",            ' Transporte y mapas (más)
        "[\uD83C][\uDDE0-\uDDFF]"             ' Banderas
    }
            ' The alternatives are joined into one pattern, so a single Replace removes every
            ' listed range.
            Dim allPattern = String.Join("|", emoticonPatterns)
            ' The next pass still removes any surrogate left over, since surrogates are neither
            ' letters nor digits, so emoji outside these ranges go as well, along with letters
            ' outside the Basic Multilingual Plane.
            result = Regex.Replace(result, allPattern, "", RegexOptions.IgnoreCase)
            ' Remover caracteres especiales (puedes ajustar el rango si necesitas conservar alguno)
            result = Regex.Replace(result, "[^\p{L}\p{N}\s\.\,\;\:\!\?\-_\(\)\[\]\{\}\'\""]", "")
            ' Remover espacios extra
            result = Regex.Replace(result, "\s+", " ").Trim()
            Return result
        Catch ex As Exception
            Return input
        End Try
    End Function


    ''' <summary>
    ''' KeyPress filter for a numeric box: returns the character to let through, or Chr(0) to refuse
    ''' it, with a leading minus sign allowed. Control is late bound and needs Text, SelectionLength
    ''' and SelectedText.
    ''' </summary>
    Public Shared Function contDecimal(ByVal Control As Object, ByVal Caracter As Char, Optional ByVal SoloInt As Boolean = False, Optional ByVal cantDecimal As Integer = 2) As Char
        Return controlarDecimal(Control, Caracter, SoloInt, cantDecimal, Nothing)
    End Function
    ''' <summary>
    ''' Same filter, but with positivos True a leading minus sign is refused.
    ''' </summary>
    Public Shared Function contDecimalSigno(ByVal Control As Object, ByVal Caracter As Char, ByVal positivos As Boolean, Optional ByVal SoloInt As Boolean = False, Optional ByVal cantDecimal As Integer = 2) As Char
        Return controlarDecimal(Control, Caracter, SoloInt, cantDecimal, positivos)
    End Function

    ''' <summary>
    ''' Turns the key into the character to insert. In order: a fully selected box is emptied, a
    ''' minus sign is judged only as the first character, the group separator key becomes the
    ''' decimal separator, anything but digits and the separator is refused, a second separator is
    ''' refused, and once the text holds cantDecimal decimals every key is refused. Refused keys
    ''' become Chr(0), since an empty string converts to that Char.
    ''' </summary>
    Private Shared Function controlarDecimal(ByVal Control As Object, ByVal Caracter As Char, Optional ByVal SoloInt As Boolean = False, Optional ByVal cantDecimal As Integer = 2, Optional ByVal positivos As Boolean? = Nothing) As Char

        Dim CantComas As Short
        Dim vuelta As Char

        ' Emptying the box when everything is selected makes the minus and separator tests below
        ' see the text as it will be after typing.
        If Control.SelectionLength = Control.Text.Length Then
            Control.Text = ""
        End If
        If Caracter <> ChrW(Keys.Back) Then
            If Control.Text.Length = 0 And Caracter = SignoNegativo Then
                ' positivos is Nothing for contDecimal, and If treats Nothing as False, so the
                ' minus sign passes.
                If positivos Then
                    Return vuelta
                End If
                Return Caracter
            End If

            ' With a culture that uses "." for groups and "," for decimals, pressing "." gives
            ' ",".
            If Caracter = MilSep Then
                Caracter = DecSep
            End If
            If Not (IsNumeric(Caracter) Or Caracter = DecSep) Then
                Caracter = ""
            End If
            ' The loop stops at the first separator found, so CantComas is 0 or 1.
            If Caracter = DecSep Then
                For i As Short = 1 To Control.Text.Length
                    If CChar(Control.Text.Chars(i - 1)) = DecSep Then
                        CantComas += 1
                        Exit For
                    End If
                Next
                If CantComas >= 1 Then
                    Caracter = ""
                End If
            End If

            ' The test looks at the whole text, not at the caret, so with "12,34" and two decimals
            ' even a digit typed before the comma is refused.
            If ControlarCantDecimales(Control.Text, cantDecimal) Then
                Caracter = ""
            End If

            ' Selected text is deleted before the box handles the key, whether the key is kept or
            ' refused.
            If Control.SelectedText.Length > 0 Then
                Control.SelectedText = ""
            End If

        Else
            ' For Backspace the selection, if any, is deleted here and the Backspace itself is
            ' still returned.
            Control.SelectedText = ""
        End If

        ' Checked last so that a group separator turned into the decimal separator is also refused
        ' in integer-only boxes.
        If SoloInt = True And Caracter = DecSep Then Caracter = ""

        Return Caracter

    End Function

    ''' <summary>
    ''' True when the part after the first decimal separator already has cantdec or more characters:
    ''' "12,345" with 3 gives True, "12,3" gives False. Text with no separator has no second part,
    ''' and the caught IndexOutOfRangeException gives False.
    ''' </summary>
    Private Shared Function ControlarCantDecimales(ByVal strNumero As String, ByVal cantdec As Integer) As Boolean
        Dim NumeroR As String() = strNumero.Split(DecSep)
        Try
            If NumeroR(1).Length >= cantdec Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.IndexOutOfRangeException
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Pads Valor to TotalEspacios characters with Relleno, on the left by default or on the right
    ''' with IZQ False; text of that length or longer is cut to its first TotalEspacios characters.
    ''' Examples: ("7", 3) gives "007", ("7", 3, "0", False) gives "700", ("12345", 3) gives "123".
    ''' </summary>
    Public Shared Function CerosAIzq(ByVal Valor As String, ByVal TotalEspacios As Integer, Optional ByVal Relleno As String = "0", Optional ByVal IZQ As Boolean = True) As String

        Dim fin As String = ""

        If Valor.Length < TotalEspacios Then
            If Not IZQ Then
                fin &= Valor
            End If
            ' Relleno is appended once per missing character, so a Relleno longer than one
            ' character makes the result longer than TotalEspacios.
            For i = Valor.Length To TotalEspacios - 1
                fin &= Relleno
            Next
            If IZQ Then
                fin &= Valor
            End If
            Return fin
        Else
            Return Valor.Substring(0, TotalEspacios)
        End If

    End Function

    ''' <summary>
    ''' Returns the first two decimal digits as text, padded with "0" and never rounded: 12.5 gives
    ''' "50", 12.345 gives "34", 7 gives "00". The sign is lost, since -12.5 leaves "-0,5" and only
    ''' the part after the separator is kept.
    ''' </summary>
    Public Shared Function ObtenerDec(ByVal Valor As Decimal) As String
        'obtiene la cant. de dec de un valor (se obtienen maximo 2 dec
        Dim A As String
        ' Convert.ToInt32 throws OverflowException for values outside the Integer range.
        Dim Entero As Integer = Convert.ToInt32(System.Math.Truncate(Valor))
        ' Assigning the Decimal to a String formats it with the current culture, so the separator
        ' looked for is DecSep.
        A = Valor - Entero

        For i As Short = 1 To CShort(A.Length)
            If A.Chars(i - 1) = DecSep Then
                '"hay separador de comas"
                A = A.Substring(i)
                If A.Length > 2 Then
                    A = A.Substring(0, 2)
                ElseIf A.Length < 2 Then
                    A = A & "0"
                End If
                Return A
            End If
        Next
        Return "00"
    End Function
    ''' <summary>
    ''' Writes an amount in Spanish words as pesos and centavos, built from Numero2Letras of the
    ''' integer part, " pesos con ", and the cents in words followed by " centavos". The integer
    ''' part is truncated and the cents are the fraction times 100 converted to an Integer.
    ''' </summary>
    Public Shared Function Numero2LetrasPesosYCentavos(ByVal numero As Decimal) As String
        Dim parteEntera As Integer = Convert.ToInt32(System.Math.Truncate(numero))
        ' Convert.ToInt32 rounds half to even, so a fraction of exactly 0.005 gives 0 cents and
        ' 0.015 gives 2.
        Dim parteDecimal As Integer = Convert.ToInt32((numero - parteEntera) * 100)
        Dim pesos As String = ""

        ' Exactly one peso is written as "un peso " without "con"; every other amount, zero
        ' included, goes through Numero2Letras.
        If parteEntera = 1 Then
            pesos = "un peso "
        Else
            pesos = Numero2Letras(parteEntera.ToString() & "") & " pesos con "
        End If

        ' Zero cents read "cero centavos" and one cent "un centavo"; other cent counts go through
        ' Numero2Letras.
        If parteDecimal = 0 Then
            pesos += " cero centavos"
        ElseIf parteDecimal = 1 Then
            pesos += " un centavo"
        ElseIf parteDecimal < 1 AndAlso parteDecimal > 0 Then
            pesos += " cero "
            parteDecimal = CInt(parteDecimal) * 10
        Else
            pesos += Numero2Letras(parteDecimal.ToString() & "") & " centavos"
        End If

        Return pesos
    End Function

    ''' <summary>
    ''' Converts a number written as text into lower-case Spanish words, with decimals as "con
    ''' NN/100". Digits are read from the left; i counts a digit's place from the right (1 units, 2
    ''' tens, 3 hundreds, 4 thousands, up to 9 hundreds of millions), and flag "S" tells the units
    ''' place that a tens word already covered it. Every word ends with a space. Example: "1234,5"
    ''' with "," as decimal separator gives "un mil doscientos treinta y cuatro con 50/100".
    ''' </summary>
    Public Shared Function Numero2Letras(ByVal numero As String) As String

        Dim txtPalabras As String = ""
        Dim entero As String = ""
        Dim decimales As String = ""
        Dim flag As String = "N"

        Dim i, j, k As Integer

        ' Any group separator is first read as the decimal separator, so the text must not carry
        ' thousands separators: with "," as decimal separator, "1.234" is taken as 1,234.
        numero = numero.Replace(MilSep, DecSep)

        ' Rounds to two decimals; assigning the Decimal back to the String writes it in the
        ' current culture.
        numero = Math.Round(CType(numero, Decimal), 2)

        ' After rounding, decimal separators become group separators, which the split loop below
        ' uses as the point between integer and decimal digits.
        numero = numero.Replace(DecSep, MilSep)

        ' A leading minus sign is removed and written as "menos ".
        If Mid(numero, 1, 1) = SignoNegativo Then
            numero = Mid(numero, 2, numero.ToString.Length - 1).ToString
            txtPalabras = "menos "
        End If

        ' Strips leading zeros; if only zeros remain, the words so far, "menos " included, are
        ' cleared, so "0" gives "" and 0.5 gives "con 50/100".
        For j = 1 To numero.ToString.Length
            If Mid(numero, 1, 1) = "0" Then
                numero = Trim(Mid(numero, 2, numero.ToString.Length).ToString)
                If Trim(numero.ToString.Length) = 0 Then txtPalabras = ""
            Else
                Exit For
            End If
        Next

        ' Digits before the separator go to entero, those after it to decimales.
        For k = 1 To Len(numero)
            If Mid(numero, k, 1) = MilSep Then
                flag = "S"
            Else
                If flag = "N" Then
                    entero = entero & Mid(numero, k, 1)
                Else
                    decimales = decimales & Mid(numero, k, 1)
                End If
            End If
        Next k

        ' A single decimal digit means tenths, so "5" becomes "50".
        If Len(decimales) = 1 Then
            decimales = decimales & "0"
        End If

        flag = "N"
        ' Val reads the leading number of the text, so amounts above 999,999,999 give an empty
        ' string.
        If Val(numero) <= 999999999 Then
            For i = Len(entero) To 1 Step -1
                ' j is the same digit's position counted from the left, for Mid. For "215", i = 3
                ' reads "2", i = 2 reads "1" and i = 1 reads "5", giving "doscientos quince ".
                j = Len(entero) - (i - 1)
                Select Case i
                    Case 3, 6, 9
                        'Evalua las centenas
                        Select Case Mid(entero, j, 1)
                            Case "1"
                                ' A hundreds digit 1 is "cien" only before two zeros, so 100 reads
                                ' "cien" and 101 "ciento uno".
                                If Mid(entero, j + 1, 1) = "0" And Mid(entero, j + 2, 1) = "0" Then
                                    txtPalabras = txtPalabras & "cien "
                                Else
                                    txtPalabras = txtPalabras & "ciento "
                                End If
                            Case "2"
                                txtPalabras = txtPalabras & "doscientos "
                            Case "3"
                                txtPalabras = txtPalabras & "trescientos "
                            Case "4"
                                txtPalabras = txtPalabras & "cuatrocientos "
                            Case "5"
                                txtPalabras = txtPalabras & "quinientos "
                            Case "6"
                                txtPalabras = txtPalabras & "seiscientos "
                            Case "7"
                                txtPalabras = txtPalabras & "setecientos "
                            Case "8"
                                txtPalabras = txtPalabras & "ochocientos "
                            Case "9"
                                txtPalabras = txtPalabras & "novecientos "
                        End Select
                    ' A tens digit 0 matches no case and leaves flag as it was, which is "N" here
                    ' because flag is reset at the start and after the thousands and millions
                    ' places.
                    Case 2, 5, 8
                        'Evalua las decenas
                        Select Case Mid(entero, j, 1)
                            Case "1"
                                ' 10 to 15 have their own words and set flag "S" so the units
                                ' digit adds nothing; 16 to 19 write "dieci" and leave the unit to
                                ' follow, so 17 becomes "dieci" & "siete ".
                                If Mid(entero, j + 1, 1) = "0" Then
                                    flag = "S"
                                    txtPalabras = txtPalabras & "diez "
                                End If
                                If Mid(entero, j + 1, 1) = "1" Then
                                    flag = "S"
                                    txtPalabras = txtPalabras & "once "
                                End If
                                If Mid(entero, j + 1, 1) = "2" Then
                                    flag = "S"
                                    txtPalabras = txtPalabras & "doce "
                                End If
                                If Mid(entero, j + 1, 1) = "3" Then
                                    flag = "S"
                                    txtPalabras = txtPalabras & "trece "
                                End If
                                If Mid(entero, j + 1, 1) = "4" Then
                                    flag = "S"
                                    txtPalabras = txtPalabras & "catorce "
                                End If
                                If Mid(entero, j + 1, 1) = "5" Then
                                    flag = "S"
                                    txtPalabras = txtPalabras & "quince "
                                End If
                                ' A string comparison; for single digits it is true for "6" to
                                ' "9".
                                If Mid(entero, j + 1, 1) > "5" Then
                                    flag = "N"
                                    txtPalabras = txtPalabras & "dieci"
                                End If
                            Case "2"
                                ' 20 is "veinte"; 21 to 29 join "veinti" to the unit word, so 25
                                ' gives "veinticinco ".
                                If Mid(entero, j + 1, 1) = "0" Then
                                    txtPalabras = txtPalabras & "veinte "
                                    flag = "S"
                                Else
                                    txtPalabras = txtPalabras & "veinti"
                                    flag = "N"
                                End If
                            Case "3"
                                ' From 30 up a non-zero unit is joined with "y", so 34 gives
                                ' "treinta y cuatro ".
                                If Mid(entero, j + 1, 1) = "0" Then
                                    txtPalabras = txtPalabras & "treinta "
                                    flag = "S"
                                Else
                                    txtPalabras = txtPalabras & "treinta y "
                                    flag = "N"
                                End If
                            Case "4"
                                If Mid(entero, j + 1, 1) = "0" Then
                                    txtPalabras = txtPalabras & "cuarenta "
                                    flag = "S"
                                Else
                                    txtPalabras = txtPalabras & "cuarenta y "
                                    flag = "N"
                                End If
                            Case "5"
                                If Mid(entero, j + 1, 1) = "0" Then
                                    txtPalabras = txtPalabras & "cincuenta "
                                    flag = "S"
                                Else
                                    txtPalabras = txtPalabras & "cincuenta y "
                                    flag = "N"
                                End If
                            Case "6"
                                If Mid(entero, j + 1, 1) = "0" Then
                                    txtPalabras = txtPalabras & "sesenta "
                                    flag = "S"
                                Else
                                    txtPalabras = txtPalabras & "sesenta y "
                                    flag = "N"
                                End If
                            Case "7"
                                If Mid(entero, j + 1, 1) = "0" Then
                                    txtPalabras = txtPalabras & "setenta "
                                    flag = "S"
                                Else
                                    txtPalabras = txtPalabras & "setenta y "
                                    flag = "N"
                                End If
                            Case "8"
                                If Mid(entero, j + 1, 1) = "0" Then
                                    txtPalabras = txtPalabras & "ochenta "
                                    flag = "S"
                                Else
                                    txtPalabras = txtPalabras & "ochenta y "
                                    flag = "N"
                                End If
                            Case "9"
                                If Mid(entero, j + 1, 1) = "0" Then
                                    txtPalabras = txtPalabras & "noventa "
                                    flag = "S"
                                Else
                                    txtPalabras = txtPalabras & "noventa y "
                                    flag = "N"
                                End If
                        End Select
                    Case 1, 4, 7
                        'Evalua las unidades
                        Select Case Mid(entero, j, 1)
                            Case "1"

                                ' Units 1 is "uno" in the last place and "un" before "mil" or
                                ' "millones", so 21 gives "veintiuno " and 21000 gives "veintiun
                                ' mil ".
                                If flag = "N" Then
                                    If i = 1 Then
                                        txtPalabras = txtPalabras & "uno "
                                    Else
                                        txtPalabras = txtPalabras & "un "
                                    End If
                                End If
                            Case "2"
                                If flag = "N" Then
                                    txtPalabras = txtPalabras & "dos "
                                End If
                            Case "3"
                                If flag = "N" Then
                                    txtPalabras = txtPalabras & "tres "
                                End If
                            Case "4"
                                If flag = "N" Then
                                    txtPalabras = txtPalabras & "cuatro "
                                End If
                            Case "5"
                                If flag = "N" Then
                                    txtPalabras = txtPalabras & "cinco "
                                End If
                            Case "6"
                                If flag = "N" Then
                                    txtPalabras = txtPalabras & "seis "
                                End If
                            Case "7"
                                If flag = "N" Then
                                    txtPalabras = txtPalabras & "siete "
                                End If

                            Case "8"
                                If flag = "N" Then
                                    txtPalabras = txtPalabras & "ocho "
                                End If
                            Case "9"
                                If flag = "N" Then
                                    txtPalabras = txtPalabras & "nueve "
                                End If
                        End Select

                End Select

                ' After the thousands unit, "mil " is added only when the up to three digits of
                ' the thousands group are not all 0, so 2,500,000 gives "dos millones quinientos
                ' mil " while 1,000,000 adds no "mil". The flag is reset for the next group.
                If i = 4 Then
                    Dim tamEntero As Integer = Len(entero) - 3
                    Dim inicioMil As Integer = Math.Max(1, tamEntero - 2)
                    If Val(Mid(entero, inicioMil, (tamEntero - inicioMil) + 1)) <> 0 Then txtPalabras = txtPalabras & "mil "
                    flag = "N"
                End If

                If i = 7 Then
                    ' "millón" is used only for a 7-digit number starting with 1, so 1,000,000
                    ' gives "un millón "; 8- and 9-digit numbers always say "millones".
                    If Len(entero) = 7 And Mid(entero, 1, 1) = "1" Then
                        txtPalabras = txtPalabras & "millón "
                    Else : txtPalabras = txtPalabras & "millones "
                    End If
                    flag = "N"
                End If
            Next i

            ' Decimals are not written in words but as two digits over 100.
            If decimales <> "" Then
                Return txtPalabras & "con " & decimales & "/100"
            Else
                Return txtPalabras
            End If
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Joins the numbers with commas and no spaces, so {3, 7, 12} gives "3,7,12"; an empty list
    ''' gives "".
    ''' </summary>
    Public Shared Function ListaToString(ByVal lst As List(Of Integer)) As String
        Dim salida As String = ""
        For Each elem As Integer In lst
            salida &= elem.ToString & ","
        Next
        If salida.Length > 0 Then
            salida = salida.Remove(salida.Length - 1)
        End If
        Return salida
    End Function
    ''' <summary>
    ''' True when every space-separated word of ABuscar appears somewhere in Texto, ignoring case,
    ''' in any order and also inside longer words: "Tornillo de acero" with "acer torn" is True. An
    ''' empty search always matches, empty text matches only an empty search, and Nothing for either
    ''' throws.
    ''' </summary>
    Public Shared Function ContienePalabras(ByVal Texto As String, ByVal ABuscar As String) As Boolean
        If Texto.Length = 0 And ABuscar.Length = 0 Then
            Return True
        ElseIf Texto.Length = 0 Then
            Return False
        ElseIf ABuscar.Length = 0 Then
            Return True
        End If

        Dim PalabrasABuscar As String()
        ' Two spaces in a row give an empty word, and every text contains the empty string, so
        ' that word always matches.
        PalabrasABuscar = ABuscar.Split(" ")

        For Each palabra In PalabrasABuscar
            If Not Texto.ToLower.Contains(palabra.ToLower) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Same test with the words split on separador instead of a space.
    ''' </summary>
    Public Shared Function ContienePalabras(ByVal Texto As String, ByVal ABuscar As String, ByVal separador As String) As Boolean
        If Texto.Length = 0 And ABuscar.Length = 0 Then
            Return True
        ElseIf Texto.Length = 0 Then
            Return False
        ElseIf ABuscar.Length = 0 Then
            Return True
        End If

        Dim PalabrasABuscar As String()
        PalabrasABuscar = ABuscar.Split({separador}, StringSplitOptions.None)

        For Each palabra In PalabrasABuscar
            If Not Texto.ToLower.Contains(palabra.ToLower) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns the number formed by the leading digits: "123abc" gives 123, while "abc" or "" give
    ''' 0. Digits after the first other character are ignored, and more digits than an Integer can
    ''' hold make CInt throw OverflowException.
    ''' </summary>
    Public Shared Function ParteNumerica(ByVal texto As String) As Integer
        Dim salida As String = ""
        For Each c In texto.ToCharArray
            If Not IsNumeric(c) Then
                Exit For
            Else
                salida &= c
            End If
        Next

        If IsNumeric(salida) Then
            Return CInt(salida)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Tests a shortcut written like "Ctrl+Shift+S": every part must hold for the pressed key.
    ''' Modifiers are only required to be down, so "Ctrl+S" also matches Ctrl+Shift+S. Other names
    ''' are compared with the KeyCode's enum name, ignoring case, such as "F5" or "Delete".
    ''' </summary>
    Public Shared Function PresionoTeclas(ByVal e As KeyEventArgs, ByVal teclas As String) As Boolean
        Dim conjunto As Boolean = True
        For Each tecla As String In teclas.Split("+")
            Select Case tecla.ToUpper
                Case "Ctrl".ToUpper
                    conjunto = conjunto And e.Control
                Case "Alt".ToUpper
                    conjunto = conjunto And e.Alt
                Case "Shift".ToUpper
                    conjunto = conjunto And e.Shift
                Case "Del".ToUpper
                    conjunto = conjunto And e.KeyCode.ToString.ToUpper = Keys.Delete.ToString.ToUpper
                Case "Esc".ToUpper
                    conjunto = conjunto And e.KeyCode.ToString.ToUpper = Keys.Escape.ToString.ToUpper
                Case Else
                    conjunto = conjunto And e.KeyCode.ToString.ToUpper = tecla.ToUpper
            End Select
        Next

        Return conjunto
    End Function

    ''' <summary>
    ''' Turns each digit of the absolute value into a letter through getTalraRo, keeps a comma
    ''' and upper-cases the result. Example with "," as decimal separator: 1250.5 gives
    ''' "MAIS,I". The sign is dropped, and any other character ends the code, so with "." as
    ''' decimal separator only the integer part is coded.
    ''' </summary>
    Public Shared Function codTalraRo(ByVal Importe As Decimal) As String
        Dim salida As String = ""

        For Each c As Char In Math.Abs(Importe).ToString
            If IsNumeric(c) Then
                salida &= getTalraRo(CInt(c.ToString))
            ElseIf c = "," Then
                salida &= c
            Else
                Return salida.ToUpper
            End If
        Next

        Return salida.ToUpper
    End Function

    ''' <summary>
    ''' Maps each digit 0–9 to a different lower-case letter; codTalraRo upper-cases the letters it
    ''' gets from here.
    ''' </summary>
    Public Shared Function getTalraRo(ByVal i As Integer) As Char
        Select Case i
            Case 1
                Return "m"
            Case 2
                Return "a"
            Case 3
                Return "r"
            Case 4
                Return "t"
            Case 5
                Return "i"
            Case 6
                Return "n"
            Case 7
                Return "o"
            Case 8
                Return "l"
            Case 9
                Return "e"
            Case 0
                Return "s"
        End Select
    End Function

    ''' <summary>
    ''' Like codTalraRo but with the getJulioCesar letters, and it keeps the culture's decimal
    ''' separator and the negative sign. Decimal.ToString keeps trailing zeros, so with "," as
    ''' decimal separator 12.50 codes as "JU,OR" and 12.5 as "JU,O".
    ''' </summary>
    Public Shared Function codJulioCesar(ByVal Importe As Decimal) As String
        Dim salida As String = ""
        ' Decimal.ToString writes no group separators, so digits, DecSep and the minus sign cover
        ' every character of the value.
        For Each c As Char In Importe.ToString
            If IsNumeric(c) Then
                salida &= getJulioCesar(CInt(c.ToString))
            ElseIf c = DecSep Then
                salida &= c
            ElseIf c = SignoNegativo Then
                salida &= c
            Else
                Return salida.ToUpper
            End If
        Next

        Return salida.ToUpper
    End Function

    ''' <summary>
    ''' As in getTalraRo, unmatched values return Chr(0).
    ''' </summary>
    Public Shared Function getJulioCesar(ByVal i As Integer) As Char
        Select Case i
            Case 1
                Return "j"
            Case 2
                Return "u"
            Case 3
                Return "l"
            Case 4
                Return "i"
            Case 5
                Return "o"
            Case 6
                Return "c"
            Case 7
                Return "e"
            Case 8
                Return "s"
            Case 9
                Return "a"
            Case 0
                Return "r"
        End Select
    End Function

    ''' <summary>
    ''' Decodes a code back to a number. "," and "." are kept as ",", the negative sign is kept,
    ''' and every other character goes through numJulioCesar. The text becomes a Decimal under the
    ''' current culture, so "," is read as the decimal separator only where the culture uses it.
    ''' </summary>
    Public Shared Function JulioCesarADecimal(ByVal jc As String) As Decimal
        Dim salida As String = ""
        For Each c As Char In jc.ToLower
            If c = "," Or c = "." Then
                salida &= ","
            ElseIf c = SignoNegativo Then
                salida &= c
            Else
                ' A letter outside the code adds "-1" to the text, so "jx" becomes "1-1", which
                ' the conversion on return cannot read as a number.
                salida &= numJulioCesar(c).ToString.Trim
            End If
        Next

        Return salida
    End Function

    ''' <summary>
    ''' Inverse of getJulioCesar, ignoring case; every other character gives -1, which
    ''' JulioCesarValido and controlarJulioCesar use to refuse it.
    ''' </summary>
    Public Shared Function numJulioCesar(ByVal c As Char) As Integer
        Select Case Char.ToLower(c)
            Case "j"
                Return 1
            Case "u"
                Return 2
            Case "l"
                Return 3
            Case "i"
                Return 4
            Case "o"
                Return 5
            Case "c"
                Return 6
            Case "e"
                Return 7
            Case "s"
                Return 8
            Case "a"
                Return 9
            Case "r"
                Return 0
            Case Else
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' True when the text is made only of code letters with at most one "," or ".", and the decoded
    ''' value has at most two decimals. The minus sign is not a code letter here, so negative codes
    ''' are refused. Example with "," as decimal separator: "J,UL" decodes to 1,23 and is valid,
    ''' while "J,ULI" decodes to 1,234 and is not.
    ''' </summary>
    Public Shared Function JulioCesarValido(ByVal jc As String) As Boolean
        Dim contComas As Integer = 0
        For Each c As Char In jc.ToLower
            If c = "," Or c = "." Then
                c = ","
                contComas += 1
                If contComas > 1 Then
                    Return False
                Else
                    Continue For
                End If
            ElseIf numJulioCesar(c) = -1 Then
                Return False
            End If
        Next

        ' The decoded Decimal is turned back into text in the current culture before its decimals
        ' are counted.
        If ControlarCantDecimales(JulioCesarADecimal(jc), 3) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' KeyPress filter for a code box: returns the key to let through, upper-cased, or Chr(0).
    ''' valor is the text with the selection taken out, as it would be once typing replaces it.
    ''' Backspace always passes; "," or "." pass as "," only when no comma is left in valor; a code
    ''' letter passes only if the resulting text keeps fewer than three characters after the decimal
    ''' separator.
    ''' </summary>
    Public Shared Function controlarJulioCesar(ByVal control As Object, ByVal c As Char) As Char
        Dim salida As String = ""
        Dim valor As String = control.Text.Substring(0, control.SelectionStart) + control.Text.Substring(control.SelectionStart + control.SelectionLength)
        If c = ChrW(Keys.Back) Then
            salida = CStr(c)
        ElseIf c = "," Or c = "." Then
            If Not valor.Contains(",") Then
                salida = ","
            End If
        ElseIf numJulioCesar(c) >= 0 Then
            ' For a letter, valor is rebuilt with the key at the caret, so the decimal count is
            ' taken on the text as it would look after this key.
            valor = control.Text.Substring(0, control.SelectionStart) + c + control.Text.Substring(control.SelectionStart + control.SelectionLength)
            If Not ControlarCantDecimales(valor, 3) Then
                salida = CStr(c)
            End If
        End If

        ' An empty salida converts to Chr(0) on return, which refuses the key.
        Return salida.Trim.ToUpper
    End Function

    ''' <summary>
    ''' Copies only the primary screen into a new bitmap of its size; other monitors are not
    ''' included. The caller owns the bitmap.
    ''' </summary>
    Public Shared Function CaptureScreen() As Bitmap
        Dim pantalla As Screen = Screen.PrimaryScreen

        Dim bmp As New Bitmap(pantalla.Bounds.Width, pantalla.Bounds.Height)

        Dim g As Graphics = Graphics.FromImage(bmp)

        g.CopyFromScreen(pantalla.Bounds.Location, Point.Empty, pantalla.Bounds.Size)

        Return bmp

    End Function

    ''' <summary>
    ''' Encodes the bitmap in the given format and returns the bytes as Base64.
    ''' </summary>
    Public Shared Function BitmapToBase64String(ByVal bmp As Bitmap, ByVal imageFormat As ImageFormat) As String

        Dim strMyImage As String = String.Empty
        Dim ms As New MemoryStream()
        bmp.Save(ms, imageFormat)

        '<-- In some cases, you might face "Invalid Parameter" exception
        ' due to improper stream move to byte array code, so instead move
        ' code like following -->

        ms.Position = 0

        Dim byImage As Byte() = ms.ToArray()
        ms.Close()
        Return System.Convert.ToBase64String(byImage)

    End Function

    ''' <summary>
    ''' Same as BitmapToBase64String for any Image; the Using block disposes the stream.
    ''' </summary>
    Public Shared Function ImageToBase64String(ByVal image As System.Drawing.Image, ByVal imageFormat As System.Drawing.Imaging.ImageFormat) As String

        Using ms As New MemoryStream()
            'Convert Image to byte[]
            image.Save(ms, imageFormat)
            Dim imageBytes As Byte() = ms.ToArray()

            ' Convert byte[] to Base64 String
            Dim base64String As String = Convert.ToBase64String(imageBytes)
            ms.Close()
            Return base64String
        End Using

    End Function


    ''' <summary>
    ''' Decodes Base64 into an Image; text that is not valid Base64 throws FormatException, and
    ''' bytes that are not an image make FromStream throw.
    ''' </summary>
    Public Shared Function ImageFromBase64String(ByVal base64 As String) As System.Drawing.Image

        ' The stream stays open, because the image reads from it for as long as it is used.
        Dim ms As New MemoryStream(Convert.FromBase64String(base64))
        ' Convert byte[] to Image
        Dim retImage = System.Drawing.Image.FromStream(ms)

        Return retImage

    End Function
    ''' <summary>
    ''' Decodes Base64 into bytes; the stream round trip gives the same bytes as
    ''' Convert.FromBase64String alone.
    ''' </summary>
    Public Shared Function BytesFromBase64String(ByVal base64 As String) As Byte()

        Using ms As New MemoryStream(Convert.FromBase64String(base64))
            Dim result As Integer = Convert.ToInt32(ms.Length)
            Dim bytes(result - 1) As Byte
            ms.Read(bytes, 0, result)
            ms.Flush()
            ms.Close()

            Return bytes
        End Using

    End Function

    Public Shared Function BytesToBase64String(ByVal b() As Byte) As String
        Return Convert.ToBase64String(b)
    End Function

    ''' <summary>
    ''' Deletes every file in the program's folder whose name matches *pic*.jpg. A file in use makes
    ''' Delete throw and stops the loop.
    ''' </summary>
    Public Shared Sub ClearPic()
        Dim directory As DirectoryInfo = New DirectoryInfo(My.Application.Info.DirectoryPath)
        Dim files As FileInfo() = directory.GetFiles("*pic*.jpg")
        For Each file As FileInfo In files
            file.Delete()
        Next file
    End Sub

    ''' <summary>
    ''' Returns the image's bytes in its own file format when possible, written through a temporary
    ''' file from Path.GetTempFileName; Nothing gives Nothing.
    ''' </summary>
    Public Shared Function Image2Bytes(ByVal img As Image) As Byte()
        If img IsNot Nothing Then
            Dim str As String = Path.GetTempFileName()
            Dim stream As New FileStream(str, FileMode.OpenOrCreate, FileAccess.ReadWrite)

            Dim imgFormat As ImageFormat
            ' Jpeg, Png, Bmp and Gif are mapped to the shared ImageFormat objects; other formats
            ' are passed on as RawFormat.
            If img.RawFormat.Equals(ImageFormat.Jpeg) Then
                imgFormat = ImageFormat.Jpeg
            ElseIf img.RawFormat.Equals(ImageFormat.Png) Then
                imgFormat = ImageFormat.Png
            ElseIf img.RawFormat.Equals(ImageFormat.Bmp) Then
                imgFormat = ImageFormat.Bmp
            ElseIf img.RawFormat.Equals(ImageFormat.Gif) Then
                imgFormat = ImageFormat.Gif
            Else
                imgFormat = img.RawFormat
            End If

            ' If saving in that format fails, such as for a format without an encoder, the image
            ' is written as PNG instead.
            Try
                img.Save(stream, imgFormat)
            Catch ex As Exception
                img.Save(stream, ImageFormat.Png)
            End Try


            ' Rewinds to read back what Save wrote.
            stream.Position = 0
            Dim length As Integer = CInt(stream.Length)
            Dim buffer As Byte() = New Byte(length - 1) {}
            stream.Read(buffer, 0, length)
            stream.Close()
            Return buffer
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Finds the installed decoder whose format id matches the image's RawFormat and returns its
    ''' MIME type, or "image/unknown".
    ''' </summary>
    Private Shared Function GetMimeType(ByVal i As Image) As String

        Dim formatoId As Guid = i.RawFormat.Guid

        Dim decoder As ImageCodecInfo() = ImageCodecInfo.GetImageDecoders()

        For Each dec As ImageCodecInfo In decoder

            If dec.FormatID = formatoId Then

                Return dec.MimeType

            End If

        Next dec

        Return "image/unknown"

    End Function

    ''' <summary>
    ''' Decodes bytes into a Bitmap; Nothing gives Nothing, and bytes that are not an image also
    ''' give Nothing, since the error is swallowed. The stream stays open, because a Bitmap built
    ''' from a stream reads from it while it lives.
    ''' </summary>
    Public Shared Function Bytes2Image(ByVal bytes As Byte()) As Image
        If bytes Is Nothing Then
            Return Nothing
        Else

            Dim stream As New MemoryStream(bytes)
            Dim bm As Bitmap = Nothing

            Try
                bm = New Bitmap(stream)
            Catch ex As Exception
            End Try

            Return bm
        End If
    End Function

    ''' <summary>
    ''' Builds an icon from the bitmap's handle through GetHicon; Nothing or undecodable bytes give
    ''' Nothing.
    ''' </summary>
    Public Shared Function Bytes2Icon(ByVal bytes As Byte()) As Icon
        If bytes Is Nothing Then
            Return Nothing
        Else

            Dim stream As New MemoryStream(bytes)

            Try
                Dim bm As New Bitmap(stream)

                Return System.Drawing.Icon.FromHandle(bm.GetHicon)
            Catch ex As Exception
            End Try

        End If
    End Function
    ''' <summary>
    ''' Lets the user pick an image and returns a copy 240 wide and 320 tall for a portrait image,
    ''' or 320 wide and 240 tall for a landscape or square one; cancelling or an unreadable file
    ''' gives Nothing.
    ''' </summary>
    <STAThread>
    Public Shared Function NewImage() As Image
        Dim fileName As String = ""

        Dim dynImg As Image = getImage(fileName)

        If dynImg Is Nothing Then Return Nothing

        Dim imgH, imgW As Integer

        If dynImg.Height > dynImg.Width Then
            imgW = 320
            imgH = 240
        Else
            imgH = 320
            imgW = 240
        End If

        ' Bitmap takes width then height, so imgH is used as the width here: in the portrait
        ' branch imgH is 240, giving 240 × 320.
        Return New Bitmap(dynImg, imgH, imgW)
    End Function

    ''' <summary>
    ''' Lets the user pick an image and scales it to imgW × imgH; when one side is 0 it is derived
    ''' from the other to keep the aspect ratio, and both 0 throws. fileName receives the chosen
    ''' path.
    ''' </summary>
    Public Shared Function NewImage(ByVal imgH As Integer, ByVal imgW As Integer, Optional ByRef fileName As String = "") As Image

        Dim dynImg As Image = getImage(fileName)

        If dynImg Is Nothing Then Return Nothing

        Dim height As Integer = dynImg.Height
        Dim width As Integer = dynImg.Width

        If imgH = 0 AndAlso imgW > 0 Then
            ' Example: an 800 × 600 image with imgW 200 and imgH 0 gives imgH = (60000 / 800 ×
            ' 200) / 100 = 150.
            imgH = Convert.ToInt32((CDec((height * 100) / width) * imgW) / 100)
        ElseIf imgW = 0 AndAlso imgH > 0 Then
            imgW = Convert.ToInt32((CDec((width * 100) / height) * imgH) / 100)
        ElseIf imgW = 0 AndAlso imgH = 0 Then
            Throw New Exception("Falta configurar los parámetros ALTO_FOTO_PRODUCTO y/o ANCHO_FOTO_PRODUCTO")
        End If

        ' When both sides are given the image is stretched to them, whatever its ratio.
        Dim retBmp As New Bitmap(dynImg, imgW, imgH)

        ' Tag keeps the full-size original for the caller.
        retBmp.Tag = dynImg

        Return retBmp
    End Function


    ''' <summary>
    ''' Shows an open dialog for image files and loads the choice; fileName is set only when loading
    ''' succeeds. An unreadable file shows a warning and gives Nothing, as does cancelling.
    ''' </summary>
    Public Shared Function getImage(Optional ByRef fileName As String = "") As Image

        Dim dialog As New OpenFileDialog()
        dialog.Title = "Selecccionar la imagen"
        dialog.Filter = "Imágenes soportadas|*.jpg;*.jpeg;*.png;*.gif;*.tif;*.bmp;*.ico|Imagen JPG - JPEG|*.jpg|PNG - Portable Network Graphics|*.png|GIF - Graphics Interchange Format|*.gif"
        dialog.FileName = ""

        If dialog.ShowDialog = DialogResult.OK Then
            Try
                ' Image.FromFile keeps the file locked until the image is disposed.
                Dim retImage As Image = Image.FromFile(dialog.FileName)
                fileName = dialog.FileName
                Return retImage
            Catch ex As Exception
                MessageBox.Show("No se pudo obtener la imagen. Verifique que sea un archivo válido de tipo imagen.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End Try
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a property by name through TypeDescriptor, so properties added by a custom type
    ''' descriptor are found too. An unknown name yields no descriptor, and the GetValue call then
    ''' throws NullReferenceException.
    ''' </summary>
    Public Shared Function EvaluatePropertyValue(ByVal dataItem As Object, ByVal [property] As String) As Object
        Return TypeDescriptor.GetProperties(dataItem)([property]).GetValue(dataItem)
    End Function

    ''' <summary>
    ''' Decodes an object holding a non-empty Byte() into an Image; Nothing, other types and empty
    ''' arrays give Nothing. A decoding error is shown in a message box and also gives Nothing.
    ''' </summary>
    Public Shared Function GetImageFromBytes(ByVal data As Object) As Image
        Dim _retorno As Image = Nothing
        Dim _tempMS As MemoryStream = Nothing
        Try
            If data IsNot Nothing AndAlso GetType(Byte()).IsAssignableFrom(data.[GetType]()) Then
                Dim _data As Byte() = Nothing
                _data = DirectCast(data, Byte())
                If _data.Length > 0 Then
                    Dim _byLength As Integer = _data.Length
                    Dim _index As Integer = 0
                    _tempMS = New MemoryStream(_data, _index, _byLength)
                    _retorno = Image.FromStream(_tempMS)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            _retorno = Nothing
        Finally
            ' The stream of a decoded image stays open, because the image reads from it.
            If _tempMS IsNot Nothing AndAlso _retorno Is Nothing Then
                _tempMS.Close()
            End If
        End Try
        Return _retorno
    End Function

    ''' <summary>
    ''' Returns a bitmap of the given size filled with one colour, set pixel by pixel.
    ''' </summary>
    Public Shared Function DrawImageColor(ByVal Color As Color, ByVal Width As Integer, ByVal Height As Integer) As Bitmap

        Dim Bmp As New Bitmap(Width, Height)
        For X As Integer = 0 To Bmp.Width - 1
            For Y As Integer = 0 To Bmp.Height - 1
                Bmp.SetPixel(X, Y, Color)
            Next
        Next
        Return Bmp
    End Function

    ''' <summary>
    ''' Reads a colour back from the text Color.ToString writes, or from a bare list. "Color [A=255,
    ''' R=10, G=20, B=30]" gives FromArgb(255, 10, 20, 30); "10, 20, 30" gives that colour, opaque;
    ''' "Color [Red]" or "Red" goes to Color.FromName.
    ''' </summary>
    Public Shared Function getColor(ByVal valor As String) As Color

        valor = valor.Replace("Color [", "")
        valor = valor.Replace("]", "")

        If valor.Contains(",") Then
            Dim coords As New List(Of Integer)
            For Each elem As String In valor.Split(",")
                ' The number after "=" is read; a part without "=" is read whole, since IndexOf
                ' gives -1 and the substring starts at 0.
                coords.Add(CInt(elem.Substring(elem.IndexOf("=") + 1)))
            Next
            If coords.Count > 3 Then
                Return Color.FromArgb(coords.Item(0), coords.Item(1), coords.Item(2), coords.Item(3))
            Else
                ' RGB builds the OLE colour value that FromOle turns back into an opaque Color.
                Return ColorTranslator.FromOle(RGB(coords.Item(0), coords.Item(1), coords.Item(2)))
            End If
        Else
            Return Color.FromName(valor)
        End If

    End Function

    ''' <summary>
    ''' Treats the watermark's top-left pixel colour as transparent, changing watermark_bm itself,
    ''' then draws it onto result_bm at x, y.
    ''' </summary>
    Public Shared Sub DrawWatermark(ByVal watermark_bm As Bitmap, ByVal result_bm As Bitmap, ByVal x As Integer, ByVal y As Integer)
        watermark_bm.MakeTransparent(watermark_bm.GetPixel(0, 0))

        Dim canvas As Graphics = Graphics.FromImage(result_bm)
        canvas.DrawImage(watermark_bm, x, y)
    End Sub

    ''' <summary>
    ''' Draws imagen1 onto imagen2 at x, y; imagen2 is changed in place.
    ''' </summary>
    Public Shared Sub UnirImagenes(ByVal imagen1 As Bitmap, ByVal imagen2 As Bitmap, ByVal x As Integer, ByVal y As Integer)
        Dim g As Graphics = Graphics.FromImage(imagen2)
        g.DrawImage(imagen1, x, y)
    End Sub

    ''' <summary>
    ''' Places the images side by side, top-aligned, on a bitmap as wide as all of them and as tall
    ''' as the tallest; every image is followed by separacion pixels, the last one too. Example:
    ''' widths 100 and 50 with separacion 10 give width 170 and x positions 0 and 110. An empty list
    ''' gives a 1×1 bitmap, and every item must be a Bitmap or the assignment to elem throws
    ''' InvalidCastException.
    ''' </summary>
    Public Shared Function UnirImagenes(ByVal lstImagenes As List(Of Image), Optional ByVal separacion As Integer = 0) As Bitmap
        If lstImagenes.Count = 0 Then Return New Bitmap(1, 1)

        Dim tamBmp As New Size(0, 0)
        Dim lstBmp As New List(Of Bitmap)
        For Each img In lstImagenes
            tamBmp.Width += img.Width + separacion
            If img.Height > tamBmp.Height Then
                tamBmp.Height = img.Height
            End If

            ' elem is the caller's image itself, so the next line changes the resolution
            ' of the input images.
            Dim elem As Bitmap = img
            ' Drawing at x, y scales an image by its resolution against the target's, so giving
            ' every image and the result the first image's resolution keeps each one drawn at its
            ' pixel size.
            elem.SetResolution(lstImagenes.First.HorizontalResolution, lstImagenes.First.VerticalResolution)
            lstBmp.Add(elem)
        Next

        ' Covers a list whose images have zero width or height.
        If tamBmp.Width = 0 Or tamBmp.Height = 0 Then
            Return New Bitmap(1, 1)
        End If


        Dim result As New Bitmap(tamBmp.Width, tamBmp.Height)
        result.SetResolution(lstImagenes.First.HorizontalResolution, lstImagenes.First.VerticalResolution)

        Dim x As Integer = 0
        For Each bm As Bitmap In lstBmp
            UnirImagenes(bm, result, x, 0)
            x += bm.Width + separacion
        Next

        Return result

    End Function

    ''' <summary>
    ''' Asks for a file name and writes the grid's visible, non-image columns there as a worksheet
    ''' through EPPlus; under VirtualUI the file is then sent to the user. Returns False when the
    ''' dialog is cancelled.
    ''' </summary>
    Public Shared Function DataGridView2Excel(ByVal dgv As DataGridView) As Boolean

        Dim vUI As New VirtualUI
        Using sfdFile As SaveFileDialog = GetExcelSaveFileDialog()
            If sfdFile.ShowDialog = DialogResult.OK Then
                Dim strFilePath As String = sfdFile.FileName
                DataGridView2ExcelFile(dgv, strFilePath)

                ' In a VirtualUI session the file exists on the machine running the program, so
                ' DownloadFile passes it on to the remote user.
                If vUI.Active Then
                    vUI.DownloadFile(strFilePath)
                End If
                Return True
            End If
        End Using

        Return False
    End Function


    ''' <summary>
    ''' Writes headers in row 1 and one row per visible grid row from row 2 on, columns in display
    ''' order; image and hidden columns are left out and the new-row placeholder is skipped. Cells
    ''' whose value is Nothing stay empty.
    ''' </summary>
    Private Shared Sub DataGridView2ExcelFile(ByVal dgv As DataGridView, filePath As String)

        ' Manejo de archivos con using para liberar recursos
        Using pckg As New ExcelPackage(New FileInfo(filePath))
            ' Crear worksheet
            Dim wSheet As ExcelWorksheet = pckg.Workbook.Worksheets.Add("Datos")

            ' Obtener columnas visibles ordenadas
            Dim lstCols As List(Of DataGridViewColumn) = (From c As DataGridViewColumn In dgv.Columns
                                                          Where c.Visible AndAlso Not TypeOf c Is DataGridViewImageColumn
                                                          Order By c.DisplayIndex).ToList()

            ' Escribir encabezados
            For i As Integer = 0 To lstCols.Count - 1
                ' Row and column numbers in EPPlus start at 1.
                wSheet.Cells(1, i + 1).Value = lstCols(i).HeaderText
            Next

            ' Escribir datos
            Dim filaExcel As Integer = 2
            For Each fila As DataGridViewRow In dgv.Rows
                If Not fila.IsNewRow AndAlso fila.Visible Then
                    For col As Integer = 0 To lstCols.Count - 1
                        Dim valor As Object = fila.Cells(lstCols(col).Index).Value

                        ' Manejo de imágenes
                        If TypeOf valor Is Image Then
                            valor = Nothing ' Mejor no añadir nada o crear métodos para añadir imágenes al Excel
                        End If

                        ' Asignar valor y formato
                        If valor IsNot Nothing Then
                            ' Manejar formato numérico y de fechas si es necesario
                            If TypeOf valor Is Decimal Then
                                ' Decimal values show two decimals; other numeric values show
                                ' none, so 1.5 stored as Double displays as 2.
                                wSheet.Cells(filaExcel, col + 1).Style.Numberformat.Format = "0.00"
                            ElseIf IsNumeric(valor) Then
                                wSheet.Cells(filaExcel, col + 1).Style.Numberformat.Format = "0"
                            ElseIf IsDate(valor) Then
                                ' A date with any time part gets the date-and-time format;
                                ' midnight dates show the date only.
                                If CDate(valor).TimeOfDay.TotalSeconds > 0 Then
                                    wSheet.Cells(filaExcel, col + 1).Style.Numberformat.Format = "dd/MM/yyyy HH:mm"
                                Else
                                    wSheet.Cells(filaExcel, col + 1).Style.Numberformat.Format = "dd/MM/yyyy"
                                End If
                            End If

                            wSheet.Cells(filaExcel, col + 1).Value = valor
                        End If
                    Next
                    filaExcel += 1
                End If
            Next

            ' Guardar
            pckg.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Copies the table, keeps the columns shown in the grid under their header text, drops the
    ''' hidden ones and writes the result as XML to the file chosen in an Excel save dialog. Any
    ''' error is shown in a message box.
    ''' </summary>
    Public Shared Sub DataGridView2Excel(ByVal Dtable As DataTable, ByVal Grilla As DataGridView)
        If Grilla Is Nothing Then
            Throw New ArgumentNullException("No DataGridView was provided for export")
        End If

        Dim vUI As New VirtualUI
        Using sfdFile As SaveFileDialog = GetExcelSaveFileDialog()
            If sfdFile.ShowDialog = DialogResult.OK Then
                Dim strFilePath As String = sfdFile.FileName

                Try
                    Dim dtableAux As DataTable = Dtable.Copy
                    ' A column that takes part in a key or constraint cannot be removed, so the
                    ' primary key and constraints are cleared first.
                    dtableAux.PrimaryKey = Nothing
                    dtableAux.Constraints.Clear()

                    ' Columns are matched by DataPropertyName; a grid column bound to no table
                    ' column makes Remove or Item fail, and two visible columns with the same
                    ' header text make the rename fail, both ending in the error message.
                    For Each column As DataGridViewColumn In Grilla.Columns
                        If Not column.Visible Then
                            dtableAux.Columns.Remove(column.DataPropertyName)
                        Else
                            dtableAux.Columns.Item(column.DataPropertyName).ColumnName = column.HeaderText
                        End If
                    Next

                    ' IgnoreSchema writes only the data, one element per row and column, without
                    ' the XSD.
                    dtableAux.WriteXml(strFilePath, XmlWriteMode.IgnoreSchema)


                    If vUI.Active Then
                        vUI.DownloadFile(strFilePath)
                    End If
                    MessageBox.Show("Exportacion exitosa", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
            End If
        End Using


    End Sub

    ''' <summary>
    ''' Exports one grid with an optional title and footer through the multi-grid
    ''' DataGridView2Excel; a Nothing grid does nothing.
    ''' </summary>
    Public Shared Sub DataGridView2Excel(ByVal Grilla As DataGridView, Optional ByVal nombreArchivo As String = "", Optional ByVal titulo As String = "", Optional ByVal pie As String = "")

        Dim lTitulo As New List(Of String)
        Dim lPie As New List(Of String)
        Dim lGrilla As New List(Of DataGridView)

        If Not Grilla Is Nothing Then
            lTitulo.Add(titulo)
            lPie.Add(pie)
            lGrilla.Add(Grilla)
            DataGridView2Excel(nombreArchivo, "", lTitulo, lGrilla, lPie)
        End If

    End Sub


    ''' <summary>
    ''' First step of the Excel interop export: starts Excel, asks for the file name and, on OK,
    ''' adds a workbook, takes its active sheet and shows a borderless progress form with a bar from
    ''' 0 to cantFilas. All of these come back through the ByRef arguments, and nombreArchivo gets
    ''' the chosen path. Returns False on cancel.
    ''' </summary>
    Private Shared Function CreateExcel(ByRef nombreArchivo As String, ByRef excel As Microsoft.Office.Interop.Excel.ApplicationClass, ByRef wBook As Microsoft.Office.Interop.Excel.Workbook, ByRef wSheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal cantFilas As Integer, ByRef p As ProgressBar, ByRef l As Label) As Boolean
        Dim res As Boolean = False
        ' Excel is started before the dialog, so the cancel branch below must close it again.
        excel = New Microsoft.Office.Interop.Excel.ApplicationClass

        Using SfdFile As SaveFileDialog = GetExcelSaveFileDialog(nombreArchivo)
            If SfdFile.ShowDialog = Windows.Forms.DialogResult.OK Then

                nombreArchivo = SfdFile.FileName

                'Crea el libro
                wBook = excel.Workbooks.Add
                wSheet = wBook.ActiveSheet


                Dim formProgreso As New Form
                p = New ProgressBar
                l = New Label

                formProgreso.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
                formProgreso.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
                formProgreso.ClientSize = New System.Drawing.Size(285, 57)
                formProgreso.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
                formProgreso.ControlBox = False
                formProgreso.StartPosition = FormStartPosition.CenterScreen

                p.Location = New System.Drawing.Point(12, 12)
                p.Size = New System.Drawing.Size(261, 23)
                l.Location = New System.Drawing.Point(30, 42)
                l.Size = New System.Drawing.Size(0, 13)
                l.AutoSize = True
                formProgreso.Controls.Add(p)
                formProgreso.Controls.Add(l)
                formProgreso.Show()

                p.Minimum = 0
                p.Value = 0
                ' AddGrid adds 1 per grid row, so the total row count of all grids fills the bar.
                p.Maximum = cantFilas

                res = True
            End If
        End Using
        If Not res Then
            ' Cancelled: the Excel started above is closed again.
            excel.Quit()
            ReleaseObject(excel)
        End If
        Return res
    End Function

    ''' <summary>
    ''' Writes a bold text in row X, merges it across cantCol columns when cantCol is above 0 and
    ''' moves X down one row; empty text writes nothing and uses no row.
    ''' </summary>
    Private Shared Sub AddTexto(ByVal texto As String, ByRef X As Integer, ByRef Y As Integer, ByRef Excel As Microsoft.Office.Interop.Excel.ApplicationClass, ByVal cantCol As Integer)
        If texto.Length > 0 Then
            Excel.Cells(X, Y) = texto
            Excel.Cells(X, Y).Font.Bold = True
            ' Cells here belong to Excel's active sheet, which is the sheet CreateExcel stored in
            ' wSheet.
            If cantCol > 0 Then Excel.Range(Excel.Cells(X, 1), Excel.Cells(X, cantCol)).Merge()
            X += 1
        End If
    End Sub
    ''' <summary>
    ''' Writes the visible headers in row X in display order, then every grid row below them, and
    ''' leaves X on the row after the last one. Y ends one past the last header column.
    ''' </summary>
    Private Shared Sub AddGrid(ByRef X As Integer, ByRef Y As Integer, ByRef Grid As DataGridView, ByRef wSheet As Microsoft.Office.Interop.Excel.Worksheet, ByRef excel As Microsoft.Office.Interop.Excel.ApplicationClass, ByRef p As ProgressBar, ByRef l As Label)
        For Each col As DataGridViewColumn In (From z As DataGridViewColumn In Grid.Columns Order By z.DisplayIndex).ToList
            If col.Visible Then
                excel.Cells(X, Y) = col.HeaderText
                ' Sets the text format on every cell of the sheet, so values written later as
                ' strings, such as codes with leading zeros, stay as typed; numeric cells get "0"
                ' again below.
                excel.Cells.NumberFormat = "@"
                Y += 1
            End If
        Next
        ' The bold range runs one column past the last header, since Y was already advanced.
        wSheet.Range(wSheet.Cells(X, 1), wSheet.Cells(X, Y)).Font.Bold = True
        X += 1

        For Each row As DataGridViewRow In Grid.Rows
            Y = 1
            Dim grilla As DataGridView = Grid
            With row
                ' Cells are sorted by their column's display index so values line up under the
                ' headers.
                For Each cel As DataGridViewCell In (From cel2 As DataGridViewCell In row.Cells Order By grilla.Columns.Item(cel2.ColumnIndex).DisplayIndex).ToList
                    Try
                        ' A cell is not Visible when its row or its column is hidden, so a hidden
                        ' grid row leaves an empty sheet row but keeps its place.
                        If cel.Visible Then
                            If cel.Value IsNot Nothing Then
                                ' Images are written as empty cells.
                                If cel.Value.ToString = "System.Drawing.Bitmap" Then
                                    ' The sheet row is the grid row index plus X, so grid row 0
                                    ' lands right under the headers.
                                    excel.Cells(cel.RowIndex + X, Y) = ""
                                Else
                                    excel.Cells(cel.RowIndex + X, Y) = cel.Value.ToString
                                End If
                                If IsNumeric(cel.Value) Then excel.Cells(cel.RowIndex + X, Y).NumberFormat = "0"
                            Else
                                excel.Cells(cel.RowIndex + X, Y) = cel.Value
                            End If

                            ' Boolean columns show "X" for True and "" for False, replacing what
                            ' was written above.
                            If cel.ValueType Is GetType(Boolean) Then
                                excel.Cells(cel.RowIndex + X, Y) = IIf(CBool(cel.Value), "X", "")
                            End If
                            Y += 1
                        End If


                    Catch ex As Exception
                        ' The cell stays as written so far, and the next one keeps its column.
                        If cel.Visible Then Y += 1
                    End Try

                Next

                p.Value += 1
                ' Share of rows done across all grids, so 50 of 200 shows "25%".
                l.Text = CStr(Math.Round(p.Value * 100 / p.Maximum, 2)) & "%"

            End With
        Next
        ' RowCount includes the new-row placeholder when the grid allows adding rows, and that row
        ' was written too, so it also takes a sheet row.
        X += Grid.RowCount
    End Sub


    ''' <summary>
    ''' Last step: fits column widths, removes any file already at the path, closes the progress
    ''' form and saves the workbook. Under VirtualUI the file is downloaded and Excel is closed;
    ''' otherwise the file is opened in the same Excel, which is made visible and left to the user.
    ''' </summary>
    Private Shared Sub SaveExcel(ByRef nombreArchivo As String, ByRef excel As Microsoft.Office.Interop.Excel.ApplicationClass, ByRef wBook As Microsoft.Office.Interop.Excel.Workbook, ByRef wSheet As Microsoft.Office.Interop.Excel.Worksheet, ByRef formProgreso As Form)
        wSheet.Columns.AutoFit()

        Try
            System.IO.File.OpenWrite(nombreArchivo).Close()
        Catch ex As Exception

        End Try
        ' Removing an existing file first lets SaveAs write to a free path.
        If System.IO.File.Exists(nombreArchivo) Then System.IO.File.Delete(nombreArchivo)

        formProgreso.Close()

        ' xlWorkbookNormal is the Excel 97–2003 workbook format, matching the .xls name from the
        ' save dialog.
        wBook.SaveAs(nombreArchivo, Microsoft.Office.Interop.Excel.XlFileFormat.xlWorkbookNormal)

        Dim vUI As New VirtualUI


        If vUI.Active Then
            vUI.DownloadFile(nombreArchivo)
            ' The user gets the file, so the hidden Excel is closed.
            excel.Quit()
            ReleaseObject(excel)
        Else
            'open the file
            excel.Workbooks.Open(nombreArchivo)
            'show to the user
            excel.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Exports several grids to one sheet: an optional sheet title, then for each non-Nothing grid
    ''' its title, headers, rows and footer, with a blank row after each block. Titles and footers
    ''' are matched by list index, and missing entries count as empty. Example with a sheet title
    ''' and one grid of n rows: title in row 1, grid title in row 3, headers in row 4, data in rows
    ''' 5 to 4 + n, footer in row 5 + n.
    ''' </summary>
    Public Shared Sub DataGridView2Excel(ByVal nombreArchivo As String, ByVal TituloExcel As String, ByVal lstTitulos As List(Of String), ByVal lstGrilla As List(Of DataGridView), Optional ByVal lstPies As List(Of String) = Nothing)
        ' Both totals skip Nothing grids; a list with no grid at all makes Max throw before any
        ' dialog opens.
        Dim cantTotal As Integer = lstGrilla.FindAll(Function(j) j IsNot Nothing).Select(Function(j) j.RowCount).Sum()
        ' ColumnCount includes hidden columns, so the sheet title may merge over more columns than
        ' any grid shows.
        Dim cantColumnas As Integer = lstGrilla.FindAll(Function(j) j IsNot Nothing).Max(Function(j) j.ColumnCount)
        Dim excel As Microsoft.Office.Interop.Excel.ApplicationClass
        Dim wBook As Microsoft.Office.Interop.Excel.Workbook
        Dim wSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim p As ProgressBar
        Dim l As Label

        If CreateExcel(nombreArchivo, excel, wBook, wSheet, cantTotal, p, l) Then
            Dim x As Integer = 1
            Dim y As Integer = 1

            If TituloExcel <> "" Then
                AddTexto(TituloExcel, x, y, excel, cantColumnas)
                ' Leaves a blank row between the sheet title and the first grid.
                x += 1
            End If

            For i As Integer = 0 To lstGrilla.Count - 1
                Dim g As DataGridView = lstGrilla.Item(i)
                If Not g Is Nothing Then

                    Dim cantVisibles As Integer = (From c As DataGridViewColumn In g.Columns Where c.Visible).Count

                    Dim tit As String = ""
                    If i <= lstTitulos.Count - 1 Then
                        tit = lstTitulos.Item(i)
                    End If

                    Dim pie As String = ""
                    If lstPies IsNot Nothing AndAlso i <= lstPies.Count - 1 Then
                        pie = lstPies.Item(i)
                    End If

                    y = 1
                    AddTexto(tit, x, y, excel, cantVisibles)
                    AddGrid(x, y, g, wSheet, excel, p, l)
                    y = 1
                    AddTexto(pie, x, y, excel, cantVisibles)

                    x += 1
                End If
            Next

            ' The progress form is found through the bar CreateExcel placed on it.
            SaveExcel(nombreArchivo, excel, wBook, wSheet, p.FindForm)
        End If
    End Sub


    ''' <summary>
    ''' Exports up to two grids; Titulo becomes the first grid's own title, the second grid has
    ''' none, and there is no sheet title.
    ''' </summary>
    Public Shared Sub DataGridView2Excel(ByVal Titulo As String, ByVal Grilla As DataGridView, ByVal Grilla2 As DataGridView, Optional ByVal Pie1 As String = "", Optional ByVal Pie2 As String = "")

        Dim lTitulo As New List(Of String)
        Dim lPie As New List(Of String)
        Dim lGrilla As New List(Of DataGridView)

        If Not Grilla Is Nothing Then
            lTitulo.Add(Titulo)
            lPie.Add(Pie1)
            lGrilla.Add(Grilla)
        End If

        If Not Grilla2 Is Nothing Then
            lTitulo.Add("")
            lPie.Add(Pie2)
            lGrilla.Add(Grilla2)
        End If

        DataGridView2Excel("", "", lTitulo, lGrilla, lPie)
    End Sub

    ''' <summary>
    ''' Lets the user pick a .csv file and reads it into a table named CSV_Table: the first line
    ''' gives the column names, later lines are split on ";" with quotes not interpreted, and every
    ''' value is a trimmed string. Returns Nothing on cancel or on any error, which is shown.
    ''' </summary>
    Public Shared Function ImportsCSV(Optional ByRef Archivo As String = "") As DataSet
        Dim Dialog As New OpenFileDialog()
        Dialog.Title = "Seleccionar archivo CSV"
        'Se establece los filtro admitidos
        Dialog.Filter = "Archivos CSV|*.csv;"
        ' EndsWith is case-sensitive, so a name ending in ".CSV" gets ".csv" added.
        If Archivo <> "" And Not Archivo.EndsWith(".csv") Then Archivo = Archivo & ".csv"

        Dialog.FileName = Archivo

        If Dialog.ShowDialog() = DialogResult.OK Then
            Archivo = Dialog.FileName
        Else
            Return Nothing
        End If
        Dialog = Nothing

        Try
            Dim ds As New DataSet()
            Dim table As New DataTable("CSV_Table")
            ds.Tables.Add(table)

            Using sr As New StreamReader(Archivo, System.Text.Encoding.Default)

                Dim headerLine As String = sr.ReadLine()
                If Not String.IsNullOrEmpty(headerLine) Then
                    Dim headers As String() = headerLine.Split(";"c)
                    For Each header In headers
                        ' Duplicate header names make Columns.Add throw, which ends the import
                        ' with a message; an empty header gets a default column name.
                        table.Columns.Add(header.Trim())
                    Next

                    ' Leer datos
                    While Not sr.EndOfStream
                        Dim line As String = sr.ReadLine()
                        If Not String.IsNullOrEmpty(line) Then
                            Dim values As String() = line.Split(";"c)
                            Dim newRow As DataRow = table.NewRow()
                            ' Values beyond the header count are dropped, and missing ones stay
                            ' DBNull.
                            For i As Integer = 0 To Math.Min(values.Length - 1, headers.Length - 1)
                                newRow(i) = If(values(i) Is Nothing, "", values(i).Trim())
                            Next
                            table.Rows.Add(newRow)
                        End If
                    End While
                End If
            End Using

            Return ds
        Catch e As Exception
            MessageBox.Show(e.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lets the user pick an Excel file and reads the first table its OLE DB schema lists into a
    ''' DataSet, first row as column names. Returns Nothing on cancel or error.
    ''' </summary>
    Public Shared Function Imports4Excel(Optional ByRef Archivo As String = "") As DataSet
        Dim Dialog As New OpenFileDialog()
        Dialog.Title = "Selecccionar la imagen"
        'Se establece los filtro admitidos
        Dialog.Filter = "Archivos soportados|*.xls;*.xlsx;"
        ' Names without .xls or .xlsx, compared case-sensitively, get ".xls" added.
        If Archivo <> "" And Not Archivo.EndsWith(".xls") And Not Archivo.EndsWith(".xlsx") Then Archivo = String.Concat(Archivo, ".xls")
        Dialog.FileName = Archivo

        If Dialog.ShowDialog() = DialogResult.OK Then
            Archivo = Dialog.FileName
        Else
            Return Nothing
        End If
        Dialog = Nothing

        ' ******************************************
        ' ***** CONEXION CON EL ARCHIVO EXCEL ******
        Dim oledbConn As New OleDbConnection()
        Dim sTabla As String

        ' Archivos: *.xls
        ' Archivos: *.xlsb
        ' Archivos: *.xlsm
        ' Archivos: *.xlsx

        With oledbConn
            ' Select Case compares text under Option Compare Text, so ".XLSX" matches too. An
            ' extension not listed leaves the connection string empty, and Open then fails with a
            ' message.
            Select Case New System.IO.FileInfo(Archivo).Extension
                Case ".xls"
                    ' Jet reads .xls while the newer formats use the ACE provider. HDR=yes takes
                    ' the first row as column names, and IMEX=1 reads mixed-type columns as text.
                    .ConnectionString = "Provider=Microsoft.Jet.Oledb.4.0; data source= " + Archivo + ";Extended properties=""Excel 8.0;hdr=yes;imex=1"""
                Case ".xlsx"
                    .ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source= " & Archivo & ";Extended Properties=""Excel 12.0 Xml;HDR=YES"""
                Case ".xlsb"
                    .ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source= " & Archivo & ";Extended Properties=""Excel 12.0;HDR=YES"""
                Case ".xlsm"
                    .ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source= " & Archivo & ";Extended Properties=""Excel 12.0 Macro;HDR=YES"""
                Case Else
            End Select

            Try
                .Open()

                Dim dtable As DataTable
                dtable = .GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
                ' The first row of the schema table names the sheet or range that is read.
                sTabla = dtable.Rows(CInt(0))("TABLE_NAME").ToString
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                .Close()
                Return Nothing
            End Try
        End With

        ' ****************************************
        ' ***** CONSULTA SOBRE ARCHIVO EXCEL ******
        Dim oledbConsulta As New OleDbCommand
        With oledbConsulta
            .Connection = oledbConn
            .CommandType = CommandType.Text
            ' Se lee todo
            .CommandText = "SELECT * FROM [" & sTabla & "]"
        End With

        ' *******************************************
        ' ***** LECTURA DEL ARCHIVO EN DATAGRID *****
        Dim oleDataAdapter As New OleDbDataAdapter(oledbConsulta)
        Dim datalist As New DataSet
        Try
            oleDataAdapter.Fill(datalist)

            Return datalist
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        Finally
            ' The connection closes whether Fill succeeds or not.
            oledbConn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads one sheet, HOJA without the trailing $, of an Excel file into a table. WHERE is
    ''' appended as is, right after the sheet name, so it must start with a space, as in " WHERE
    ''' [Codigo] = 5". Errors are shown and give Nothing.
    ''' </summary>
    Private Function MostrarDatExcel(ByVal RUTA As String, ByVal HOJA As String, ByVal WHERE As String) As DataTable
        Dim ds As New DataSet()
        Dim StringConexion As String = String.Empty

        Dim fi As New IO.FileInfo(RUTA)

        Select Case fi.Extension
            Case ".xls"
                StringConexion = "Provider=Microsoft.Jet.Oledb.4.0; data source= " + RUTA + ";Extended properties=""Excel 8.0;hdr=yes;imex=1"""
            Case ".xlsx"
                StringConexion = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source= " & RUTA & ";Extended Properties=""Excel 12.0 Xml;HDR=YES"""
            Case ".xlsb"
                StringConexion = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source= " & RUTA & ";Extended Properties=""Excel 12.0;HDR=YES"""
            Case ".xlsm"
                StringConexion = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source= " & RUTA & ";Extended Properties=""Excel 12.0 Macro;HDR=YES"""
        End Select

        Dim cnx As New OleDbConnection(StringConexion)

        Try
            ds = New DataSet
            Dim da As New OleDbDataAdapter("Select * From [" & HOJA & "$]" & IIf(WHERE = String.Empty, "", WHERE), cnx)
            cnx.Open()
            da.Fill(ds)
            cnx.Close()
            Return ds.Tables(0)
        Catch ex As Exception
            cnx.Close()
            MessageBox.Show(ex.Message, "Informa", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Save dialog for semicolon-separated CSV starting on the desktop; a given name gets ".csv"
    ''' unless it already ends so.
    ''' </summary>
    Public Shared Function GetCSVSaveFileDialog(Optional ByVal nombreArchivo As String = "") As SaveFileDialog
        Dim sfdFile As SaveFileDialog = New SaveFileDialog
        sfdFile.CheckPathExists = True
        sfdFile.AddExtension = True
        sfdFile.ValidateNames = True
        sfdFile.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        sfdFile.DefaultExt = ".csv"
        sfdFile.Filter = "CSV (delimitado por punto y coma) (*.csv)|*.csv"

        If nombreArchivo <> "" Then
            If Not nombreArchivo.EndsWith(".csv") Then
                nombreArchivo &= ".csv"
            End If

            sfdFile.FileName = nombreArchivo
        End If

        Return sfdFile
    End Function

    ''' <summary>
    ''' Save dialog for .xls files starting on the desktop; a name not ending in .xls or .xlsx gets
    ''' ".xls".
    ''' </summary>
    Public Shared Function GetExcelSaveFileDialog(Optional ByVal nombreArchivo As String = "") As SaveFileDialog
        Dim sfdFile As SaveFileDialog = New SaveFileDialog
        sfdFile.CheckPathExists = True
        sfdFile.AddExtension = True
        sfdFile.ValidateNames = True
        sfdFile.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        sfdFile.DefaultExt = ".xls"
        sfdFile.Filter = "Microsoft Excel Workbook (*.xls)|*.xls"

        If nombreArchivo <> "" Then
            If Not nombreArchivo.EndsWith(".xls") And Not nombreArchivo.EndsWith(".xlsx") Then
                nombreArchivo &= ".xls"
            End If

            sfdFile.FileName = nombreArchivo
        End If

        Return sfdFile
    End Function

    ''' <summary>
    ''' Calls ReleaseComObject until the reference count reaches 0, so this process holds no more
    ''' references to the COM object and Excel can exit. Errors are ignored, and setting o clears
    ''' only the local copy.
    ''' </summary>
    Private Shared Sub ReleaseObject(ByVal o As Object)
        Try
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(o) > 0)

            End While
        Catch
        Finally
            o = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a .dbf file and reads it, first through Jet and, if that fails, with
    ''' LeerDBF. Index files with the same base name are deleted from disk beforehand. Returns
    ''' Nothing on cancel or when both readers fail.
    ''' </summary>
    Public Shared Function ImportarDBF(Optional ByRef Archivo As String = "") As DataSet
        Dim Dialog As New OpenFileDialog()
        Dialog.Title = "Seleccionar archivo DBF"
        'Se establece los filtro admitidos
        Dialog.Filter = "Archivos DBF|*.dbf;"
        If Archivo <> "" And Not Archivo.EndsWith(".dbf") Then Archivo = Archivo & ".dbf"

        Dialog.FileName = Archivo

        If Dialog.ShowDialog() = DialogResult.OK Then
            Archivo = Dialog.FileName
        Else
            Return Nothing
        End If
        Dialog = Nothing

        ' Limpiar archivos de índice corruptos
        LimpiarIndicesCorruptos(Archivo)

        ' Intentar importar usando múltiples métodos
        Try
            ' Método 1: Usar Jet OLEDB
            Return ImportarConJet(Archivo)
        Catch ex As Exception
        End Try

        ' Método 2: Leer directamente el archivo DBF
        Try
            ' The manual reader is tried only after Jet failed; its own error is written to the
            ' console.
            Return LeerDBF(Archivo)
        Catch ex As Exception
            Console.WriteLine("Lectura manual falló: " & ex.Message)
        End Try

        ' Si todos los métodos fallan
        MessageBox.Show("No se pudo importar el archivo DBF." & vbCrLf & vbCrLf &
                        "PARA SOLUCIONAR ESTE PROBLEMA:" & vbCrLf &
                        "1. Descarga Microsoft Access Database Engine:" & vbCrLf &
                        "   https://www.microsoft.com/download/details.aspx?id=54920" & vbCrLf & vbCrLf &
                        "2. Si tu aplicación es de 64 bits, descargar versión x64" & vbCrLf &
                        "3. Si tienes Office instalado, ejecutar con:" & vbCrLf &
                        "   AccessDatabaseEngine_X64.exe /passive" & vbCrLf & vbCrLf &
                        "4. Reiniciar la aplicación después de instalar", "Instalar Access Database Engine")
        ' Reached only when both readers failed.
        Return Nothing
    End Function

    ''' <summary>
    ''' Deletes the .cdx, .ndx, .idx and .mdx files that share the table's base name in its folder;
    ''' files that cannot be deleted are left.
    ''' </summary>
    Private Shared Sub LimpiarIndicesCorruptos(archivo As String)
        Dim directorio As String = Path.GetDirectoryName(archivo)
        Dim nombreBase As String = Path.GetFileNameWithoutExtension(archivo)

        Dim extensionesIndice() As String = {".cdx", ".ndx", ".idx", ".mdx"}

        For Each extension As String In extensionesIndice
            Dim archivoIndice As String = Path.Combine(directorio, nombreBase & extension)
            If File.Exists(archivoIndice) Then
                Try
                    ' Eliminar el archivo de índice para evitar problemas
                    File.Delete(archivoIndice)
                Catch
                    ' Ignorar errores al eliminar
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' With Jet's dBASE driver the folder is the data source and the file name is the table. The
    ''' three dBASE versions are tried in order, the first connection that fills the table wins, and
    ''' if all fail an exception is thrown.
    ''' </summary>
    Private Shared Function ImportarConJet(archivo As String) As DataSet
        Dim ds As New DataSet()
        Dim directorio As String = Path.GetDirectoryName(archivo)
        Dim nombreArchivo As String = Path.GetFileName(archivo)

        ' Configuraciones más agresivas para ignorar errores de índice
        Dim connectionStrings() As String = {
        $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={directorio};Extended Properties=""dBASE IV;HDR=Yes;DELETED=NO;""",
        $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={directorio};Extended Properties=""dBASE III;HDR=Yes;DELETED=NO;""",
        $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={directorio};Extended Properties=""dBASE 5.0;HDR=Yes;DELETED=NO;"""
    }

        For Each connStr As String In connectionStrings
            Try
                Using conn As New OleDbConnection(connStr)
                    conn.Open()

                    ' Usar SELECT * que evita problemas de índice en la mayoría de casos
                    Dim query As String = $"SELECT * FROM [{nombreArchivo}]"

                    Using adapter As New OleDbDataAdapter(query, conn)
                        adapter.Fill(ds, "DBF_Table")
                    End Using
                End Using
                Return ds
            Catch ex As Exception
                Continue For
            End Try
        Next

        Throw New Exception("No se pudo leer el archivo DBF con ningún proveedor")
    End Function

    Public Class CampoDBF
        Public Nombre As String
        Public Tipo As Char
        Public Longitud As Byte
        Public Decimales As Byte
    End Class

    ''' <summary>
    ''' Reads a dBASE table directly: the 32-byte header gives the record count, header length and
    ''' record length, then 32-byte field descriptors follow until the header ends, then
    ''' fixed-length records. Every field becomes a string column. Deleted records are skipped, and
    ''' so is a record that fails to read.
    ''' </summary>
    Public Shared Function LeerDBF(rutaArchivo As String) As DataSet
        Dim ds As New DataSet()
        Dim table As New DataTable("DBF_Table")

        Using fs As New FileStream(rutaArchivo, FileMode.Open, FileAccess.Read)
            Using reader As New BinaryReader(fs)
                ' Leer cabecera DBF
                ' Offset 0: Versión del archivo
                ' Offset 4-7: Número de registros (Int32)
                ' Offset 8-9: Longitud de la cabecera (Int16)
                ' Offset 10-11: Longitud de cada registro (Int16)

                reader.ReadByte() ' Versión
                reader.ReadByte() ' Año
                reader.ReadByte() ' Mes  
                reader.ReadByte() ' Día

                ' Bytes 4–7 hold the record count, bytes 8–9 the header length and bytes 10–11 the
                ' record length, read little-endian as BinaryReader does.
                Dim numRegistros As Int32 = reader.ReadInt32()
                Dim longCabecera As Int16 = reader.ReadInt16()
                Dim longRegistro As Int16 = reader.ReadInt16()

                ' Saltar bytes reservados
                reader.ReadBytes(2) ' Reserved
                reader.ReadByte()   ' Incomplete transaction
                reader.ReadByte()   ' Encryption flag
                reader.ReadBytes(12) ' Free record thread
                reader.ReadByte()   ' Multi-user dBASE
                reader.ReadByte()   ' Production index
                ' These skips bring the reader to byte 32, where the first field descriptor
                ' starts: 4 + 4 + 2 + 2 + 20 bytes.
                reader.ReadBytes(2) ' Reserved

                ' Leer definición de campos
                Dim campos As New List(Of CampoDBF)
                Dim offsetActual As Integer = 32

                ' Each descriptor is 32 bytes and the header ends with one terminator byte, so a
                ' header length of 97 holds (97 − 1 − 32) / 32 = 2 fields, at bytes 32 and 64.
                While offsetActual < longCabecera - 1
                    Dim campo As New CampoDBF()

                    ' Leer nombre del campo (11 bytes)
                    Dim nombreBytes As Byte() = reader.ReadBytes(11)
                    ' Names are padded with NUL bytes, which TrimEnd removes.
                    campo.Nombre = System.Text.Encoding.ASCII.GetString(nombreBytes).TrimEnd(vbNullChar)

                    ' Tipo de campo
                    campo.Tipo = Chr(reader.ReadByte())

                    ' Saltar dirección
                    reader.ReadBytes(4)

                    ' Longitud y decimales
                    campo.Longitud = reader.ReadByte()
                    campo.Decimales = reader.ReadByte()

                    ' Saltar bytes reservados
                    reader.ReadBytes(14)

                    campos.Add(campo)
                    offsetActual += 32
                End While

                ' Leer terminador
                reader.ReadByte() ' 0x0D

                ' Crear columnas del DataTable
                For Each campo As CampoDBF In campos
                    ' All columns are strings, whatever the field type; two fields with the same
                    ' name make Add throw, which ends the read.
                    table.Columns.Add(campo.Nombre, GetType(String))
                Next

                ' Leer registros
                Dim registrosLeidos As Integer = 0
                For i As Integer = 0 To numRegistros - 1
                    Try
                        ' Leer byte de borrado
                        Dim deletedByte As Byte = reader.ReadByte()

                        ' A record starts with one flag byte; "*" marks it deleted, and the rest
                        ' of the record is skipped.
                        If deletedByte = Asc("*"c) Then
                            ' Registro borrado, saltar
                            reader.ReadBytes(longRegistro - 1)
                            Continue For
                        End If

                        Dim row As DataRow = table.NewRow()

                        ' Leer valores de cada campo
                        For j As Integer = 0 To campos.Count - 1
                            Dim campo As CampoDBF = campos(j)

                            Try
                                ' Leer bytes del campo
                                Dim valorBytes As Byte() = reader.ReadBytes(campo.Longitud)
                                ' Text is read in the Windows Latin code page, so accents and ñ stay.
                                Dim valorString As String = System.Text.Encoding.GetEncoding(1252).GetString(valorBytes)

                                ' Asignar valor
                                row(j) = LimpiarValorSeguro(valorString)
                            Catch
                                ' A field that cannot be read becomes an empty string.
                                row(j) = ""
                            End Try
                        Next

                        table.Rows.Add(row)
                        registrosLeidos += 1

                    Catch ex As Exception
                        Console.WriteLine($"Error leyendo registro {i}: {ex.Message}")
                        ' Saltar al siguiente registro
                        Try
                            ' On an error the reader moves one record length minus one past where
                            ' it stopped; if the move fails, reading ends.
                            reader.BaseStream.Seek(reader.BaseStream.Position + longRegistro - 1, SeekOrigin.Begin)
                        Catch
                            Exit For
                        End Try
                    End Try
                Next

                ' Logs how many records were read against the count in the header.
                Console.WriteLine($"Registros leídos exitosamente: {registrosLeidos} de {numRegistros}")
            End Using
        End Using

        ds.Tables.Add(table)
        Return ds
    End Function

    ' Función auxiliar para limpiar valores de caracteres especiales
    Private Shared Function LimpiarValorSeguro(valor As String) As String
        ' Removes NUL and control characters from a field value, keeping tabs, carriage returns
        ' and every printable character; line feeds and other control characters are dropped. The
        ' final Trim removes the space padding fixed-width fields carry.
        If String.IsNullOrEmpty(valor) Then Return ""

        ' Solo eliminar caracteres de control peligrosos, mantener caracteres visibles
        Dim resultado As New System.Text.StringBuilder()

        For Each c As Char In valor
            ' Solo eliminar caracteres de control que puedan causar problemas
            ' Mantener todos los caracteres imprimibles incluyendo ñ, acentos, símbolos
            If AscW(c) = 0 OrElse
               (Char.IsControl(c) AndAlso c <> vbTab AndAlso c <> vbCrLf AndAlso c <> vbCr) Then
                ' Omitir caracteres de control peligrosos
                Continue For
            Else
                resultado.Append(c)
            End If
        Next

        Return resultado.ToString().Trim()
    End Function
    ''' <summary>
    ''' Only trims; Nothing and empty give "".
    ''' </summary>
    Private Shared Function SinLimpiar(valor As String) As String
        If String.IsNullOrEmpty(valor) Then Return ""

        Return valor.Trim()
    End Function

    ''' <summary>
    ''' Writes every column, hidden ones included, and every row, the new-row placeholder included
    ''' as an empty line, as semicolon-separated text. Values are written as they are, unquoted.
    ''' File.WriteAllText writes UTF-8 without a byte order mark.
    ''' </summary>
    Public Shared Sub ExportToCSV(ByVal dgv As DataGridView)
        If dgv Is Nothing Then
            Throw New ArgumentNullException("No DataGridView was provided for export")
        End If

        Dim vUI As New VirtualUI()

        Using sfdFile As SaveFileDialog = GetCSVSaveFileDialog()
            If sfdFile.ShowDialog = DialogResult.OK Then
                Dim strFilePath As String = sfdFile.FileName

                Try
                    Dim sb As New Text.StringBuilder()

                    ' Agregar encabezados
                    For i As Integer = 0 To dgv.Columns.Count - 1
                        sb.Append(dgv.Columns(i).HeaderText)
                        If i < dgv.Columns.Count - 1 Then
                            sb.Append(";") ' Separador punto y coma
                        End If
                    Next
                    sb.AppendLine()

                    ' Agregar filas
                    For Each fila As DataGridViewRow In dgv.Rows
                        For j As Integer = 0 To dgv.Columns.Count - 1
                            sb.Append(fila.Cells(j).Value)
                            If j < dgv.Columns.Count - 1 Then
                                sb.Append(";") ' Separador punto y coma
                            End If
                        Next
                        sb.AppendLine()
                    Next

                    File.WriteAllText(strFilePath, sb.ToString())

                    If vUI.Active Then
                        vUI.DownloadFile(strFilePath)
                    End If

                    MessageBox.Show("Exportacion exitosa", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes the visible columns, in collection order rather than display order, and every row
    ''' except the new-row placeholder, with values quoted by EscaparCSV. Returns False on cancel.
    ''' StreamWriter with Encoding.UTF8 starts the file with a UTF-8 byte order mark.
    ''' </summary>
    Public Shared Function ExportDataGridViewToCSV(grilla As DataGridView, Optional nombreArchivo As String = "") As Boolean
        Dim vUI As New VirtualUI
        Using sfd As New SaveFileDialog()
            sfd.Filter = "CSV (*.csv)|*.csv"

            If String.IsNullOrWhiteSpace(nombreArchivo) Then
                ' Without a name the dialog offers "OrdenesCompra.csv".
                sfd.FileName = "OrdenesCompra.csv"
            Else
                sfd.FileName = If(nombreArchivo.EndsWith(".csv", StringComparison.OrdinalIgnoreCase), nombreArchivo, nombreArchivo & ".csv")
            End If


            If sfd.ShowDialog() <> DialogResult.OK Then
                Return False
            Else
                Using sw As New StreamWriter(sfd.FileName, False, System.Text.Encoding.UTF8)
                    ' Escribir encabezados
                    Dim headers As New List(Of String)
                    For Each col As DataGridViewColumn In grilla.Columns
                        If col.Visible Then
                            headers.Add(EscaparCSV(col.HeaderText))
                        End If
                    Next
                    sw.WriteLine(String.Join(";", headers))

                    ' Escribir filas
                    For Each row As DataGridViewRow In grilla.Rows
                        If Not row.IsNewRow Then
                            Dim celdas As New List(Of String)
                            For Each col As DataGridViewColumn In grilla.Columns
                                If col.Visible Then
                                    ' A Nothing cell value is written as an empty field.
                                    Dim valor As String = If(row.Cells(col.Index).Value, "").ToString()
                                    celdas.Add(EscaparCSV(valor))
                                End If
                            Next
                            sw.WriteLine(String.Join(";", celdas))
                        End If
                    Next
                End Using
                If vUI.Active Then
                    vUI.DownloadFile(sfd.FileName)
                End If
                Return True
            End If
        End Using
    End Function

    ''' <summary>
    ''' Quotes a field that holds ";", a quote or a line break, doubling inner quotes: the value
    ''' ab;"c" becomes "ab;""c""".
    ''' </summary>
    Private Shared Function EscaparCSV(valor As String) As String
        ' Si contiene ; o comillas, rodeamos de comillas y duplicamos comillas internas.
        If valor.Contains(";") OrElse valor.Contains("""") OrElse valor.Contains(vbCr) OrElse valor.Contains(vbLf) Then
            valor = valor.Replace("""", """""")
            valor = """" & valor & """"
        End If
        Return valor
    End Function

    ''' <summary>
    ''' Writes a Telerik grid's visible columns and its data rows as semicolon-separated UTF-8 text;
    ''' group and other non-data rows are left out. A column name with "_" adds its first part to
    ''' the header: name "Stock_Central" with header "Cantidad" gives "Stock - Cantidad".
    ''' </summary>
    Public Shared Sub ExportRadGridViewToCSV(grilla As Telerik.WinControls.UI.RadGridView, Optional nombreArchivo As String = "Exportacion")
        Dim vUI As New VirtualUI
        Using sfd As New SaveFileDialog()
            sfd.Filter = "CSV (*.csv)|*.csv"
            sfd.FileName = nombreArchivo & ".csv"

            If sfd.ShowDialog() <> DialogResult.OK Then Exit Sub

            Using sw As New StreamWriter(sfd.FileName, False, System.Text.Encoding.UTF8)
                ' Escribir encabezados visibles
                Dim headers As New List(Of String)
                For Each col As Telerik.WinControls.UI.GridViewDataColumn In grilla.Columns
                    If col.IsVisible Then
                        Dim headerText As String = col.HeaderText
                        If col.Name.Contains("_") Then
                            headerText = col.Name.Split("_")(0) & " - " & headerText
                        End If
                        headers.Add(EscaparCSV(headerText))
                    End If
                Next
                sw.WriteLine(String.Join(";", headers))

                ' Escribir filas visibles
                For Each row As Telerik.WinControls.UI.GridViewRowInfo In grilla.Rows
                    If TypeOf row Is Telerik.WinControls.UI.GridViewDataRowInfo Then

                        Dim celdas As New List(Of String)
                        For Each col As Telerik.WinControls.UI.GridViewDataColumn In grilla.Columns
                            If col.IsVisible Then
                                ' Cells are looked up by column name; Nothing becomes an empty
                                ' field.
                                Dim valor As String = If(row.Cells(col.Name).Value, "").ToString()
                                celdas.Add(EscaparCSV(valor))
                            End If
                        Next

                        sw.WriteLine(String.Join(";", celdas))
                    End If
                Next
            End Using

            If vUI.Active Then
                vUI.DownloadFile(sfd.FileName)
            End If

            MessageBox.Show("Archivo CSV generado correctamente.", "Exportación", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Using
    End Sub

    ''' <summary>
    ''' Dumps the database with mysqldump and zips the dump into the temp folder. For one
    ''' company name only it uploads the zip, then deletes both temp files. Errors are shown,
    ''' not rethrown. The FTP user and password come from the environment variables
    ''' BKP_FTP_USUARIO and BKP_FTP_CLAVE.
    ''' </summary>
    Public Shared Sub HacerBkp(ByVal Usuario As String, ByVal Password As String, ByVal Db As String, ByVal RazonSocial As String)
        Try
            Dim rsSinEspacios As String = RazonSocial.Replace(" ", "_")
            ' The .sql name pads month and day to two digits, as CerosAIzq receives them converted
            ' to text, while the zip name below does not: month 3 and day 5 give "0305" here and
            ' "35" there.
            Dim nombreArchivo As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\" & rsSinEspacios & Now.Year & CerosAIzq(Now.Month, 2, "0") & CerosAIzq(Now.Day, 2, "0") & ".sql"
            Dim nombreZip As String = rsSinEspacios & Now.Year & Now.Month & Now.Day & ".zip"

            ' mysqldump is looked for in the folder named by the machine-level MYSQLBIN
            ' environment variable.
            Dim DBDump As String = System.Environment.GetEnvironmentVariable("MYSQLBIN", System.EnvironmentVariableTarget.Machine) & "\mysqldump.exe"

            ' Double quotes are removed from the user and database names so neither can close its
            ' quoted argument.
            Dim argumentos As String = "-u """ & Usuario.Replace("""", "") & """ --add-locks --create-options --delayed-insert --disable-keys --single-transaction -q -r """ & nombreArchivo & """ """ & Db.Replace("""", "") & """"
            Dim psi As New ProcessStartInfo(DBDump, argumentos) With {.UseShellExecute = False, .CreateNoWindow = True, .WindowStyle = ProcessWindowStyle.Hidden}
            ' The password reaches mysqldump through the child's MYSQL_PWD variable instead of the
            ' command line; setting EnvironmentVariables needs UseShellExecute False.
            psi.EnvironmentVariables("MYSQL_PWD") = Password
            Using proc As Process = Process.Start(psi)
                ' The zip step must wait until the dump file is complete.
                proc.WaitForExit()
            End Using

            Using zip As New ZipFile
                zip.Password = My.Application.Info.AssemblyName.ToString.ToLower.Replace("a", "4")
                zip.AddFile(nombreArchivo)
                zip.Save(My.Computer.FileSystem.SpecialDirectories.Temp & "\" & nombreZip)
            End Using

            ' The plain .sql is deleted as soon as it is zipped.
            My.Computer.FileSystem.DeleteFile(nombreArchivo, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)

            If RazonSocial.ToUpper = "GARLEDOR" Then
                My.Computer.Network.UploadFile(My.Computer.FileSystem.SpecialDirectories.Temp & "\" & nombreZip, "ftp://backup.example/" & nombreZip, Environment.GetEnvironmentVariable("BKP_FTP_USUARIO"), Environment.GetEnvironmentVariable("BKP_FTP_CLAVE"), True, 100)
            End If

            ' The zip is deleted whether or not it was uploaded.
            My.Computer.FileSystem.DeleteFile(My.Computer.FileSystem.SpecialDirectories.Temp & "\" & nombreZip, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Connects with SSH.NET and uploads RutaArchivo/NombreArchivo under its bare name, relative to
    ''' the server's start folder for that login. Port must have a value, or Port.Value throws.
    ''' </summary>
    Public Shared Sub SubirArchivoSFTP(Host As String, Usuario As String, Clave As String, Port As Integer?, RutaArchivo As String, NombreArchivo As String)
        Dim SFTP As New Renci.SshNet.SftpClient(Host, Port.Value, Usuario, Clave)

        SFTP.Connect()

        Using fileStream As Stream = File.OpenRead($"{RutaArchivo}/{NombreArchivo}")
            SFTP.UploadFile(fileStream, $"{NombreArchivo}")
        End Using

    End Sub

    ''' <summary>
    ''' Returns the part up to and including the last backslash: "C:\a\b.txt" gives "C:\a\"; a path
    ''' without backslash gives "", and only backslashes count as separators.
    ''' </summary>
    Public Shared Function GetDirFromPath(ByVal path As String) As String
        Try
            Return path.Substring(0, path.LastIndexOf("\") + 1)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the part after the last backslash, or the whole text when there is none; Nothing
    ''' gives "".
    ''' </summary>
    Public Shared Function GetFileNameFromPath(ByVal path As String) As String
        Try
            Return path.Substring(path.LastIndexOf("\") + 1)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Cuts the file name at its last dot, so "C:\a\b.tar.gz" gives "b.tar".
    ''' </summary>
    Public Shared Function GetFileNameWithoutExtFromPath(ByVal path As String) As String
        Try
            Dim fileName As String = path.Substring(path.LastIndexOf("\") + 1)
            Dim p As Integer = fileName.LastIndexOf(".")
            If p <> -1 Then
                Return fileName.Substring(0, p)
            Else
                Return fileName
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns from the last dot anywhere in the text, dot included, so a dot in a folder name
    ''' counts when the file has none: "C:\v1.2\leeme" gives ".2\leeme".
    ''' </summary>
    Public Shared Function GetExtensionFromPath(ByVal path As String) As String
        Try
            Dim p As Integer = path.LastIndexOf(".")
            If p <> -1 Then
                Return path.Substring(p)
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Shows an open dialog limited to the given extensions and returns the chosen path, or "" on
    ''' cancel. An empty list gets "csv" added, which changes the caller's list. Example: {"csv", "
    ''' TXT "} gives the filter "Archivos soportados|*.csv;*.txt".
    ''' </summary>
    Public Shared Function getPathFile(ByVal openFileDialogName As String, ByVal fileName As String, ByVal lstFormats As List(Of String)) As String
        Dim dialog As New OpenFileDialog()
        dialog.Title = openFileDialogName

        dialog.Filter = "Archivos soportados|"

        If lstFormats.Count = 0 Then
            lstFormats.Add("csv")
        End If

        For Each fmt In lstFormats
            dialog.Filter &= "*." & fmt.Trim.ToLower & ";"
        Next

        ' Drops the ";" after the last pattern.
        dialog.Filter = dialog.Filter.Remove(dialog.Filter.Length - 1)

        If dialog.ShowDialog = DialogResult.OK Then
            fileName = dialog.FileName
        Else
            fileName = ""
        End If
        dialog = Nothing

        Return fileName
    End Function

    ''' <summary>
    ''' Asks where to save and writes contenido as a UTF-8 .txt file, showing messages.
    ''' </summary>
    Public Shared Sub CrearArchivoTxt(ByVal mensaje As String, ByVal contenido As String, ByVal nombreArchivo As String)
        CrearArchivoTxt(True, mensaje, "", contenido, nombreArchivo, ".txt", Nothing, True)
    End Sub
    ''' <summary>
    ''' Same, with the extension and encoding given; Nothing for the encoding means UTF-8.
    ''' </summary>
    Public Shared Sub CrearArchivoTxt(ByVal mensaje As String, ByVal contenido As String, ByVal nombreArchivo As String, ByVal extension As String, ByVal codificacion As System.Text.Encoding)
        CrearArchivoTxt(True, mensaje, "", contenido, nombreArchivo, extension, codificacion, True)
    End Sub

    ''' <summary>
    ''' pideUbicacion is declared as String and read as a Boolean, so callers pass True, False or
    ''' their text forms; the shorter overloads pass True. This overload never appends and discards
    ''' the final path.
    ''' </summary>
    Public Shared Function CrearArchivoTxt(ByVal pideUbicacion As String, ByVal mensaje As String, ByVal ubicacionDefecto As String, ByVal contenido As String, ByVal nombreArchivo As String, ByVal extension As String, ByVal codificacion As System.Text.Encoding, ByVal mostrarMensajesUI As Boolean) As String
        Dim ubicacion As String = ""
        Return CrearArchivoTxt(pideUbicacion, mensaje, ubicacionDefecto, contenido, nombreArchivo, extension, codificacion, mostrarMensajesUI, False, ubicacion)
    End Function

    ''' <summary>
    ''' Writes contenido to a file and returns a message on the result; ubicacion receives the path
    ''' written. Nothing encoding means UTF-8, and an extension without a leading dot gets one,
    ''' ".txt" when blank. With anexarTextoSiExiste the text is added to an existing file instead of
    ''' replacing it.
    ''' </summary>
    Public Shared Function CrearArchivoTxt(ByVal pideUbicacion As String, ByVal mensaje As String, ByVal ubicacionDefecto As String, ByVal contenido As String, ByVal nombreArchivo As String, ByVal extension As String, ByVal codificacion As System.Text.Encoding, ByVal mostrarMensajesUI As Boolean, ByVal anexarTextoSiExiste As Boolean, Optional ByRef ubicacion As String = "") As String
        If codificacion Is Nothing Then
            codificacion = System.Text.Encoding.UTF8
        End If

        Dim mjeRetorno As String = ""

        If String.IsNullOrWhiteSpace(extension) Then
            extension = ".txt"
        End If

        If Not extension.StartsWith(".") Then
            extension = "." & extension
        End If

        If pideUbicacion Then
            ' Cancelling this box skips the dialog, and the file is then still written under
            ' nombreArchivo as given.
            If MessageBox.Show(mensaje & vbCrLf & "Indique la ubicación donde desea guardar el archivo.", "Atención", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.OK Then
                Try
                    Dim sfdFile As New SaveFileDialog()
                    sfdFile.Title = "Selecccione únicamente el directorio"
                    sfdFile.FileName = ubicacionDefecto
                    sfdFile.FileName = nombreArchivo

                    ' The dialog reopens until a name is set: with a starting name, a cancel keeps
                    ' that name and ends the loop; with none, the user must pick one.
                    Do
                        If sfdFile.ShowDialog = DialogResult.OK Then
                            nombreArchivo = sfdFile.FileName
                        End If
                    Loop While String.IsNullOrWhiteSpace(nombreArchivo)

                    sfdFile = Nothing
                Catch ex As Exception
                    mjeRetorno = "No se pudo obtener la ubicación para crear el archivo."
                    If mostrarMensajesUI Then
                        MessageBox.Show(mjeRetorno, "Ha habido un problema", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End Try
            End If
        Else
            ' Without the dialog the name is joined to ubicacionDefecto with the platform
            ' separator, so "C:\out" and "informe" give "C:\out\informe".
            nombreArchivo = ubicacionDefecto & Path.DirectorySeparatorChar & nombreArchivo
        End If

        Try
            ' Under Option Compare Text the extension test ignores case; "informe" becomes
            ' "informe.txt", and "datos.csv" with ".txt" becomes "datos.csv.txt".
            If GetExtensionFromPath(nombreArchivo) <> extension Then nombreArchivo &= extension

            ' Only ubicacionDefecto is created when missing; a folder chosen in the dialog must
            ' already exist.
            If Not String.IsNullOrWhiteSpace(ubicacionDefecto) AndAlso Not My.Computer.FileSystem.DirectoryExists(ubicacionDefecto) Then
                My.Computer.FileSystem.CreateDirectory(ubicacionDefecto)
            End If
            ' With append False any existing content is replaced.
            My.Computer.FileSystem.WriteAllText(nombreArchivo, contenido, anexarTextoSiExiste, codificacion)
            mjeRetorno = "Se ha creado el archivo: " & nombreArchivo

            If mostrarMensajesUI Then
                MessageBox.Show(mjeRetorno, "Éxito!", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ubicacion = nombreArchivo
        Catch ex As Exception
            mjeRetorno = "No se pudo crear el archivo."
            If mostrarMensajesUI Then
                MessageBox.Show(mjeRetorno, "Ha habido un problema" & vbCrLf & vbCrLf & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try

        Return mjeRetorno
    End Function

    ''' <summary>
    ''' Writes the PDF bytes to ruta, or to the temp folder, under nombreArchivo with "/" turned
    ''' into "-" and ":" into a space, and opens the file when abrir is True. No extension is added
    ''' to the name.
    ''' </summary>
    Public Shared Sub DescargarPDF(ByVal pdfFoto As Byte(), Optional ByVal ruta As String = "", Optional ByVal abrir As Boolean = False, Optional ByVal nombreArchivo As String = "")
        Dim archivo As String = ""
        If Not String.IsNullOrWhiteSpace(nombreArchivo) Then
            archivo = nombreArchivo.Replace("/", "-").Replace(":", " ")
        End If
        Dim rutaDestino As String = System.IO.Path.GetTempPath()
        If Not String.IsNullOrWhiteSpace(ruta) Then
            rutaDestino = ruta
        End If
        Dim rutaCompleta As String = System.IO.Path.Combine(rutaDestino, archivo)
        Using ms As New FileStream(rutaCompleta, FileMode.Create)
            ms.Write(pdfFoto, 0, pdfFoto.Length)
        End Using
        If abrir Then
            ' Process.Start with a document path opens it with the program tied to its file type,
            ' so the name needs its .pdf for that.
            Process.Start(rutaCompleta)
        End If
    End Sub

    ''' <summary>
    ''' Joins the grid's cells, all columns by index and every row including the new-row
    ''' placeholder, into separated lines and returns the text; with guardarArchivo the text is also
    ''' saved through CrearArchivoTxt in ASCII, where characters outside ASCII become "?".
    ''' </summary>
    Public Shared Function CrearArchivoCsv(ByVal dgv As DataGridView, ByVal separador As String, ByVal guardarArchivo As Boolean, ByVal mensaje As String, ByVal nombreArchivo As String, Optional ByVal utilizaSeparador As Boolean = True, Optional ByVal extension As String = ".csv") As String
        ' A blank separator becomes ",".
        If String.IsNullOrWhiteSpace(separador) AndAlso utilizaSeparador Then
            separador = ","
        End If

        Dim limCaractSep As String = ""

        ' With utilizaSeparador, a separator inside a value is replaced so it cannot split the
        ' field: with "," it becomes ".", and with "." it becomes ",". Example with ",": the value
        ' 1,5 is written as 1.5.
        If utilizaSeparador Then
            limCaractSep = "."
        End If

        If separador = "." Then
            limCaractSep = ","
        End If

        ' Without utilizaSeparador the values are joined untouched, even with an empty separator.
        Dim lFilas As IEnumerable(Of String) = From fila As DataGridViewRow In dgv.Rows Select (String.Join(separador, From c As DataGridViewCell In fila.Cells Order By c.ColumnIndex Select If(Not utilizaSeparador, c.Value, Convert.ToString(c.Value).Replace(separador, limCaractSep))))

        Dim strFila As String = String.Join(vbCrLf, lFilas)

        If guardarArchivo Then
            CrearArchivoTxt(mensaje, strFila, nombreArchivo, extension, System.Text.Encoding.ASCII)
        End If

        Return strFila
    End Function

    ''' <summary>
    ''' Builds CSV text from cells given with row and column positions: the header lists each
    ''' columnaNombre once, ordered by columnaOrden, and rows 0 to the highest filaOrden follow,
    ''' each with its values in columnaOrden order. A row number with no cells gives an empty line,
    ''' an empty list makes First throw, and values are not quoted.
    ''' </summary>
    Public Shared Function CrearArchivoCsv(ByVal detalle As List(Of ObjetoFilaCsv), ByVal separador As String, ByVal guardarArchivo As Boolean, ByVal mensaje As String, ByVal nombreArchivo As String) As String
        Dim lstCabeceras As New List(Of String)
        If String.IsNullOrWhiteSpace(separador) Then
            separador = ";"
        End If

        ' Grouping after sorting keeps each name at the place of its lowest-ordered occurrence.
        Dim c1 As List(Of String) = (From d1 In detalle Order By d1.columnaOrden Group d1 By columnaNombre = d1.columnaNombre Into Group Select Group.First().columnaNombre).ToList()
        Dim cabecera As String = (String.Join(separador, (From c In c1 Select c).ToList()))
        lstCabeceras.Add(String.Join(vbCrLf, {cabecera}))

        ' The sort is descending, so First is the highest row number.
        Dim ultimaFila As Integer = (From d2 In detalle Order By d2.filaOrden Descending Group d2 By filaOrden = d2.filaOrden Into Group Select Group.First().filaOrden).First()

        Dim salidaXFila = New List(Of String)
        ' Example: cells (row 0, col 1, "b"), (row 0, col 0, "a") and (row 2, col 0, "c") give the
        ' lines "a;b", "" and "c" under the header.
        For i As Integer = 0 To ultimaFila
            Dim todos = (From b In detalle Where b.filaOrden = i Order By b.columnaOrden Select b.valor).ToList()
            salidaXFila.Add(String.Join(separador, (From l In todos Select l).ToList()))
        Next
        lstCabeceras.Add(String.Join(vbCrLf, salidaXFila))

        Dim strCompleto As String = String.Join(vbCrLf, lstCabeceras)

        If guardarArchivo Then
            CrearArchivoTxt(mensaje, strCompleto, nombreArchivo, ".csv", System.Text.Encoding.ASCII)
        End If

        Return strCompleto
    End Function

    ''' <summary>
    ''' Puts the given bar and label on a borderless, top-most form with no taskbar entry, centred
    ''' on screen, with the label right-aligned under the bar; the caller shows the form.
    ''' </summary>
    Public Shared Function FormularioProgreso(ByRef Progress As ProgressBar, ByRef Etiqueta As Label) As Form
        Dim formulario As New Form() With {.TopMost = True}
        formulario.Controls.Add(Etiqueta)
        formulario.Controls.Add(Progress)

        'Progress
        Progress.Location = New Point(12, 12)
        Progress.Size = New Size(261, 23)
        Progress.TabIndex = 0
        Progress.Visible = True

        'Etiqueta
        Etiqueta.AutoSize = False
        Etiqueta.AutoEllipsis = True
        Etiqueta.Width = Progress.Width
        Etiqueta.Left = Progress.Left
        With formulario
            Etiqueta.Top = Progress.Bottom + Etiqueta.Margin.Top
            Etiqueta.TextAlign = ContentAlignment.MiddleRight
            Etiqueta.Name = "Label"
            Etiqueta.TabIndex = 1
            Etiqueta.Visible = True

            'Formulario
            .AutoScaleDimensions = New SizeF(6.0!, 13.0!)
            .AutoScaleMode = AutoScaleMode.Font
            .ClientSize = New Size(285, 57)
            .ControlBox = False
            .FormBorderStyle = FormBorderStyle.None
            .MaximizeBox = False
            .MinimizeBox = False
            .ShowIcon = False
            .ShowInTaskbar = False
            .StartPosition = FormStartPosition.CenterScreen
            .ResumeLayout(False)
            .PerformLayout()
        End With

        Return formulario
    End Function

    ''' <summary>
    ''' Shows a marquee progress form with the default waiting text and returns it for
    ''' CerrarBarraDeProgreso.
    ''' </summary>
    Public Shared Function CargarBarraDeProgreso() As Form
        Return CargarBarraDeProgreso("Aguarde un instante por favor...")
    End Function

    ''' <summary>
    ''' A blank text falls back to the default one.
    ''' </summary>
    Public Shared Function CargarBarraDeProgreso(ByVal textoAMostrar As String) As Form
        Dim frmBP As Form

        If String.IsNullOrWhiteSpace(textoAMostrar) Then
            textoAMostrar = "Aguarde un instante por favor..."
        End If

        Dim progress As New ProgressBar()
        Dim etiqueta As Label = New Label() With {.Text = textoAMostrar}

        frmBP = FormularioProgreso(progress, etiqueta)

        progress.MarqueeAnimationSpeed = 30
        progress.Style = ProgressBarStyle.Marquee
        frmBP.TopMost = True
        frmBP.Show()
        ' DoEvents lets the form paint before the caller starts work that keeps the UI thread
        ' busy.
        Application.DoEvents()
        Return frmBP
    End Function
    ''' <summary>
    ''' Closes the form if there is one; the caller's variable still refers to the closed form.
    ''' </summary>
    Public Shared Sub CerrarBarraDeProgreso(ByRef frmBP As Form)
        If Not frmBP Is Nothing Then
            frmBP.Close()
        End If
    End Sub

    ''' <summary>
    ''' Same date at 00:00:00, the start of a date range.
    ''' </summary>
    Public Shared Function FechaHoraDesdeInicio(ByVal Desde As Date) As Date
        Return New Date(Desde.Year, Desde.Month, Desde.Day, 0, 0, 0)
    End Function

    ''' <summary>
    ''' Same date at 23:59:59 with no fraction, so times after 23:59:59.000 on that day fall outside
    ''' a range ending here.
    ''' </summary>
    Public Shared Function FechaHoraHastaFin(ByVal Hasta As Date) As Date
        Return New Date(Hasta.Year, Hasta.Month, Hasta.Day, 23, 59, 59)
    End Function

    ''' <summary>
    ''' Turns a number of hours into short Spanish text after titulo. Up to 23 it counts hours, up
    ''' to 719 days and hours, up to 8639 months of 720 hours, and beyond that years of 8640 hours,
    ''' adding "más de" when hours are left over. Zero or less gives "menos de una hora" without
    ''' titulo. With an empty titulo, 50 gives " 2 días, 2 horas" and 730 gives " más de 1 mes".
    ''' </summary>
    Public Shared Function FechasAmigables(ByVal tiempo As Integer, Optional ByVal titulo As String = "") As Object
        Dim strRet = "menos de una hora"

        If tiempo > 0 AndAlso tiempo < 24 Then
            strRet = IIf(tiempo > 1, $"{titulo} {tiempo} horas ", $"{titulo} {tiempo} hora ")
        End If

        If tiempo >= 24 AndAlso tiempo < 720 Then
            Dim horas As Integer = tiempo Mod 24
            ' Math.Floor on the Double quotient gives whole days, so 47 hours give " 1 día, 23
            ' horas".
            Dim dias As Integer = Math.Floor(tiempo / 24)
            If dias > 1 Then
                If horas > 1 Then
                    strRet = $"{titulo} {dias} días, {horas} horas"
                ElseIf horas = 0 Then
                    strRet = $"{titulo} {dias} días"
                Else
                    strRet = $"{titulo} {dias} días, {horas} hora"
                End If
            Else
                If horas > 1 Then
                    strRet = $"{titulo} {dias} día, {horas} horas"
                ElseIf horas = 0 Then
                    strRet = $"{titulo} {dias} día"
                Else
                    strRet = $"{titulo} {dias} día, {horas} hora"
                End If
            End If
        End If

        If tiempo >= 720 AndAlso tiempo < 8640 Then
            Dim meses As Integer = Math.Floor(tiempo / 720)
            If tiempo Mod 720 > 0 Then
                strRet = IIf(meses > 1, $"{titulo} más de {meses} meses", $"{titulo} más de {meses} mes")
            Else
                strRet = IIf(meses > 1, $"{titulo} {meses} meses", $"{titulo} {meses} mes")
            End If
        End If

        If tiempo >= 8640 Then
            Dim anios As Integer = Math.Floor(tiempo / 8640)
            If tiempo Mod 8640 > 0 Then
                strRet = IIf(anios > 1, $"{titulo} más de {anios} años", $"{titulo} más de {anios} año")
            Else
                strRet = IIf(anios > 1, $"{titulo} {anios} años", $"{titulo} {anios} año")
            End If
        End If

        Return strRet
    End Function

    ''' <summary>
    ''' desde is today minus DiasAtras days and hasta is today, both at midnight.
    ''' </summary>
    Public Shared Sub GetDesdeHastaEnDias(ByVal DiasAtras As Integer, ByRef desde As Date, ByRef hasta As Date)
        desde = Date.Today
        hasta = Date.Today
        desde = desde.AddDays(DiasAtras * -1)
    End Sub

    ''' <summary>
    ''' Sets hasta to this week's Saturday and desde to the Monday semanasAtras weeks before this
    ''' week's Monday. On a Sunday the Monday is six days back and the Saturday six days ahead. A
    ''' negative count leaves both on today. Example on a Wednesday with 1: desde is last week's
    ''' Monday, hasta this week's Saturday.
    ''' </summary>
    Public Shared Sub GetDesdeHasta(ByVal semanasAtras As Integer, ByRef desde As Date, ByRef hasta As Date)
        desde = Date.Today
        hasta = Date.Today
        If semanasAtras >= 0 Then
            'Obtengo el primer día de la semana
            While desde.DayOfWeek <> DayOfWeek.Monday
                desde = desde.AddDays(-1)
            End While
            'Obtengo el último día de la semana
            While hasta.DayOfWeek <> DayOfWeek.Saturday
                hasta = hasta.AddDays(+1)
            End While

            Dim aRestar As Integer = (-7 * semanasAtras)

            desde = desde.AddDays(aRestar)
        End If
    End Sub
    ''' <summary>
    ''' Same with a chosen first day; the last day is the one before it in the week,
    ''' (PrimerDiaSemana + 6) Mod 7, so Monday gives Sunday and Sunday gives Saturday.
    ''' </summary>
    Public Shared Sub GetDesdeHasta(ByVal PrimerDiaSemana As DayOfWeek, ByVal semanasAtras As Integer, ByRef desde As Date, ByRef hasta As Date)
        desde = Date.Today
        hasta = Date.Today
        If semanasAtras >= 0 Then
            'Obtengo el primer día de la semana
            While desde.DayOfWeek <> PrimerDiaSemana
                desde = desde.AddDays(-1)
            End While
            'Obtengo el último día de la semana
            While hasta.DayOfWeek <> (PrimerDiaSemana + 6) Mod 7
                hasta = hasta.AddDays(+1)
            End While

            Dim aRestar As Integer = (-7 * semanasAtras)

            desde = desde.AddDays(aRestar)
        End If
    End Sub

    ''' <summary>
    ''' Writes a range in words with the current culture's month names, leaving out what both dates
    ''' share: different years give both full dates, different months share the year, different days
    ''' share month and year. The same day gives just that date, without "Del ".
    ''' </summary>
    Public Shared Function DesdeHastaToLongDateString(ByVal desde As Date, ByVal hasta As Date) As String
        Dim salida As String = "Del "
        If desde.Year <> hasta.Year Then
            ' \d keeps the letter d literal, so "\de" writes the word "de" and "\del" writes
            ' "del".
            salida &= desde.ToString("dd \de MMMM \de yyyy") & " al " & hasta.ToString("dd \de MMMM \del yyyy")

        ElseIf desde.Month <> hasta.Month Then
            salida &= desde.ToString("dd \de MMMM") & " al " & hasta.ToString("dd \de MMMM \del yyyy")

        ElseIf desde.Day <> hasta.Day Then
            salida &= desde.ToString("dd") & " al " & hasta.ToString("dd \de MMMM \del yyyy")
        Else
            salida = hasta.ToString("dd \de MMMM \del yyyy")
        End If
        Return salida
    End Function

    ''' <summary>
    ''' Subtracts Day − 1 days; the time of day is kept.
    ''' </summary>
    Public Shared Function getPrimerDiaDelMes(ByVal mes As Date) As Date
        Return mes.AddDays(-mes.Day + 1)
    End Function

    ''' <summary>
    ''' First day of the next month minus one day, so any date in February of a leap year gives the
    ''' 29th; the time of day is kept.
    ''' </summary>
    Public Shared Function getUltimoDiaDelMes(ByVal mes As Date) As Date
        Dim msalida As Date = mes.AddDays(-mes.Day + 1)
        msalida = msalida.AddMonths(1)
        Return msalida.AddDays(-1)
    End Function

    ''' <summary>
    ''' Upper-cases the words and joins them with "_", so "hola mundo" gives "HOLA_MUNDO"; each
    ''' extra space adds another "_".
    ''' </summary>
    Public Shared Function ConvertStringToUppercaseAndUnderscore(ByVal cadena As String) As String
        Dim salida As String = ""
        For Each palabra As String In cadena.Split(" ")
            salida &= palabra.ToUpper & "_"
        Next
        salida = salida.Remove(salida.Count - 1)
        Return salida
    End Function

    ''' <summary>
    ''' Replaces the first {…} in the template with the due date formatted by the pattern inside it,
    ''' so "Vence {dd/MM/yyyy}" gives "Vence " and the date in that pattern. A template without
    ''' braces makes Substring throw, and the fallback gives "Vto. " and the date as dd-MM-yyyy.
    ''' </summary>
    Public Shared Function FormatoStringFechaVtoFactura(ByVal vto As Date, formatoVtoFact As String) As String
        Dim sVto As String = ""
        Dim formato As String = ""

        Try
            Dim iniFormato = formatoVtoFact.IndexOf("{") + 1
            Dim longFormato = formatoVtoFact.IndexOf("}") - iniFormato
            formato = formatoVtoFact.Substring(iniFormato, longFormato)
            sVto = Format(vto, formato)
            Return formatoVtoFact.Replace("{" & formato & "}", sVto)
        Catch ex As Exception
            sVto = Format(vto, "dd-MM-yyyy")
            Return $"Vto. {sVto}"
        End Try
    End Function

    ''' <summary>
    ''' Shows a fixed notice that the feature is not enabled.
    ''' </summary>
    Public Shared Sub MostrarMensajeDefuncionNoImplementada()
        MessageBox.Show("La función que uds. está queriendo utilizar no se encuentra habilitada. " & vbCrLf &
                        "Comuníquese con el proveedor del servicio.",
                        "Función no disponible", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#Region "Correo"
    ''' <summary>
    ''' Valid when MailAddress can parse the text, which also accepts a display name in front of an
    ''' address in angle brackets; Nothing or empty text gives False.
    ''' </summary>
    Public Shared Function ValidateEmail(ByVal email As String) As Boolean
        Try
            Dim direccion As New System.Net.Mail.MailAddress(email)
        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds a ClsEnvioMail with user and password; an error from the constructor goes to mje and
    ''' gives Nothing.
    ''' </summary>
    Public Shared Function CrearMail(ByVal mailOrigen As String, ByVal usuario As String, ByVal password As String, ByVal servidorSMTP As String, ByVal puerto As Integer, ByVal nombreDesde As String, ByVal isEnabledSsl As Boolean, Optional ByRef mje As String = "") As ClsEnvioMail
        Try
            Return New ClsEnvioMail(mailOrigen, usuario, password, servidorSMTP, puerto, nombreDesde, isEnabledSsl)
        Catch ex As Exception
            mje = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same for the token-based constructor, with the error in mje.
    ''' </summary>
    Public Shared Function CrearMailWithAuthGmail(ByVal mailOrigen As String, ByVal nombreDesde As String, ByVal clientId As String, ByVal clientSecret As String, ByVal token As String, ByVal refresToken As String, ByVal expireDate As Date, ByRef fechaHoraActual As Date, Optional ByRef mje As String = "") As ClsEnvioMail
        Try
            Return New ClsEnvioMail(mailOrigen, nombreDesde, clientId, clientSecret, token, refresToken, expireDate, fechaHoraActual)
        Catch ex As Exception
            mje = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds the bytes as an attachment whose MIME type comes from the file name's extension;
    ''' contentId, when given, lets an HTML body refer to it inline. The stream stays open because
    ''' the attachment reads it when the mail is sent. A Nothing mail is ignored.
    ''' </summary>
    Public Shared Sub AgregarAdjuntoAMail(ByRef objMail As ClsEnvioMail, ByVal bytes As Byte(), ByVal nombreArchivo As String, ByVal formato As String, Optional ByVal contentId As String = "")
        Dim ms As Stream
        If Not objMail Is Nothing Then
            ms = New MemoryStream(bytes)
            Dim att As New Attachment(ms, nombreArchivo, getMediaFormat(nombreArchivo))
            If Not String.IsNullOrWhiteSpace(contentId) Then
                att.ContentId = contentId
            End If
            objMail.Adjuntos.Add(att)
        End If
    End Sub

    ''' <summary>
    ''' Sends without a blind copy.
    ''' </summary>
    Public Shared Function EnviarMail(ByRef objMail As ClsEnvioMail, ByVal mailDestinatario As String, ByVal asunto As String, ByVal cuerpoMensaje As String, ByVal IsBodyHtml As Boolean) As Boolean
        Return EnviarMail(objMail, mailDestinatario, asunto, cuerpoMensaje, IsBodyHtml, "")
    End Function

    ''' <summary>
    ''' Fills recipient, blind copy, subject and body on the mail object and returns what its
    ''' SendMail reports; a Nothing object gives False.
    ''' </summary>
    Public Shared Function EnviarMail(ByRef objMail As ClsEnvioMail, ByVal mailDestinatario As String, ByVal asunto As String, ByVal cuerpoMensaje As String, ByVal IsBodyHtml As Boolean, ByVal mailCopiaOculta As String) As Boolean
        If objMail Is Nothing Then
            Return False
        Else
            With objMail
                .Destinatario = mailDestinatario
                .bccDestinatario = mailCopiaOculta
                .Asunto = asunto
                .CuerpoMensaje = cuerpoMensaje
                .IsBodyHtml = IsBodyHtml
                Return .SendMail
            End With
        End If
    End Function

    ''' <summary>
    ''' Maps the extension, ignoring case, to a MIME type; unlisted ones, such as .jpeg or .htm,
    ''' give "application/octet-stream".
    ''' </summary>
    Public Shared Function getMediaFormat(ByVal nombreArchivo As String) As String
        Select Case GetExtensionFromPath(nombreArchivo).Trim.ToUpper
            Case ".PDF"
                Return "application/pdf"
            Case ".RTF"
                Return "application/rtf"
            Case ".ZIP"
                Return "application/zip"
            Case ".HTML"
                Return "text/html"
            Case ".TXT"
                Return "text/plain"
            Case ".XML"
                Return "text/xml"
            Case ".GIF"
                Return "image/gif"
            ' Option Compare Text makes this match ".TIFF".
            Case ".TIFf"
                Return "image/tiff"
            Case ".JPG"
                Return "image/jpeg"
            Case ".PNG"
                Return "image/png"
            Case ".ICO"
                Return "image/ico"
            Case ".BMP"
                Return "image/bmp"
            Case Else
                Return "application/octet-stream"
        End Select

    End Function


#End Region


    ''' <summary>
    ''' Shows the print dialog preset to Impresora and returns the printer chosen, or Impresora
    ''' unchanged on cancel.
    ''' </summary>
    Public Shared Function ConfigurarImpresora(ByVal Impresora As String) As String
        ConfigurarImpresora = Impresora

        Dim prt As System.Windows.Forms.PrintDialog
        Dim Respuesta As Integer

        prt = New System.Windows.Forms.PrintDialog
        prt.PrinterSettings.PrinterName = Impresora
        Respuesta = prt.ShowDialog

        If Respuesta = Windows.Forms.DialogResult.OK Then
            ConfigurarImpresora = prt.PrinterSettings.PrinterName
        End If

    End Function

    ''' <summary>
    ''' Luhn test on the digits of the text, other characters skipped: weights 1 and 2 alternate so
    ''' that the last digit gets 1, a product above 9 loses 9, and the sum must be a multiple of 10.
    ''' Example: 4111 1111 1111 1111 sums 8 + 14 + 8 = 30, so it passes.
    ''' </summary>
    Public Shared Function EsCCValido(ByVal sTarjeta As String) As Boolean
        ' Función que comprueba si el número de tarjeta pasado
        ' es válido.

        ' Declaración de variables
        Dim bPar As Integer
        Dim iDig As Integer
        Dim iSum As Integer
        Dim iPos As Integer
        Dim sDig As String
        Dim sDigito As String

        ' Inicialización
        bPar = 0
        iDig = 0
        iSum = 0

        ' Se va cogiendo byte a byte el número de tarjeta
        ' (saltando los espacios) y se guarda, sólo si es
        ' un dígito, en sDig.
        For iPos = 1 To Len(sTarjeta)
            sDigito = Mid(sTarjeta, iPos, 1)
            If IsNumeric(sDigito) Then
                sDig = sDig & sDigito
            End If
        Next

        ' Se comprueba que se haya pasado al menos un dígito
        If CDbl(sDig) = 0 Then
            ' No digits leave sDig as Nothing, which converts to 0, so text without digits, or
            ' with only zeros, is refused.
            EsCCValido = False
            Exit Function
        End If

        ' Si es par, los dígitos se multiplican por 1 y 2
        ' alternativamente, que es lo contrario de lo que
        ' dice la página web
        If (Len(sDig) Mod 2) = 0 Then
            ' The starting weight depends on the digit count so that the last digit is always
            ' weighted 1.
            bPar = 2
        Else
            bPar = 1
        End If

        ' Se recorren todos los dígitos del número
        For iPos = 1 To Len(sDig)
            ' Si el dígito está en una posición par...
            iDig = Mid(sDig, iPos, 1) * bPar
            ' Si el producto por 2 (o por 1) es mayor que 10,
            ' se le resta 9 (es lo mismo que sumar los dos dígitos)
            If iDig > 9 Then
                iDig = iDig - 9
            End If
            ' Se suman todos los productos
            iSum = iSum + iDig
            ' Se alternan los valores de bPar:
            If bPar = 2 Then
                bPar = 1
            Else
                bPar = 2
            End If
        Next

        ' Se comprueba si la suma de los productos es o no
        ' múltiplo de 10
        If (iSum Mod 10) = 0 Then
            EsCCValido = True
        Else
            EsCCValido = False
        End If

        ' A failed check is still accepted when the raw text, spaces included, is 16 characters
        ' long and starts with the four digits tested here.
        If Not EsCCValido Then
            If sTarjeta.Length = 16 AndAlso sTarjeta.Substring(0, 4) = "5895" Then
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Computes the EAN-8 or EAN-13 check digit of a full code whose last character is the check
    ''' digit to drop. The data digits are left-padded to 17 and weighted 3 and 1 alternately from
    ''' the first padded position, which gives the last data digit weight 3. Other lengths give 0.
    ''' Example: "1234567890128" has data 123456789012, weighted sum 92, so 10 − 2 = 8.
    ''' </summary>
    Public Shared Function GenerarValidacionCodigo(ByVal codigoEAN As String) As Integer
        Dim CodigoValidador As Byte
        ' A Byte is enough: 12 digits weighted at most 3 sum to at most 216.
        Dim Sumatoria As Byte

        ' The input already carries a check digit, which is cut off before computing.
        codigoEAN = codigoEAN.Substring(0, codigoEAN.Length - 1)
        Dim longitud As Integer = Len(codigoEAN)
        Dim codigoCorrectoEAN As String

        Dim I As Byte
        Dim multiplicador As Byte

        If longitud = 7 Or longitud = 12 Then
            codigoCorrectoEAN = Right("0000000000000000" & codigoEAN, 17)
            multiplicador = 3

            For I = 1 To 17
                Sumatoria += Val(Mid(codigoCorrectoEAN, I, 1)) * multiplicador
                multiplicador = 4 - multiplicador
            Next
            CodigoValidador = CByte(Sumatoria Mod 10)
            ' A remainder of 0 gives 0, not 10.
            CodigoValidador = IIf(CodigoValidador = 0, 0, 10 - CodigoValidador)
        End If

        Return CodigoValidador

    End Function

    ''' <summary>
    ''' True when the last character equals the computed check digit; the comparison converts the
    ''' character to a number. For lengths other than 8 and 13 the expected digit is 0.
    ''' </summary>
    Public Shared Function CodigoBarraValido(ByVal cod As String) As Boolean
        If cod.Length > 0 Then
            If cod.Substring(cod.Length - 1, 1) = GenerarValidacionCodigo(cod) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the index of the first row at or after startIndex whose cell in column Columna
    ''' contains strBusc, ignoring case, and clears the selection; -1 when nothing matches or
    ''' strBusc is empty. startIndex −1 means the current row. The search does not wrap to the top.
    ''' </summary>
    Public Shared Function SearchInDataGridView(ByVal strBusc As String, ByVal Grilla As DataGridView, ByVal Columna As Integer, ByVal startIndex As Integer) As Integer
        If startIndex = -1 Then
            startIndex = Grilla.CurrentRow.Index
        End If

        If Not String.IsNullOrEmpty(strBusc) Then
            Dim row As DataGridViewRow
            For Each row In Grilla.Rows
                Try
                    ' A value that cannot be converted to String makes CType throw; the error is
                    ' shown and the search ends with -1.
                    If row.Index >= startIndex AndAlso row.Cells(Columna).Value IsNot Nothing AndAlso CType(row.Cells(Columna).Value, String).Length >= strBusc.Length AndAlso row.Cells(Columna).Value.ToString.ToLower.Contains(strBusc.ToLower) Then
                        Grilla.ClearSelection()
                        Return row.Index
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    Return -1
                End Try
            Next
        End If
        Return -1
    End Function


    ''' <summary>
    ''' Throws when the row's table has no column of that name; otherwise returns Nothing, as an
    ''' Object since no return type is declared.
    ''' </summary>
    Public Shared Function VerificarColumna(ByVal dr As DataRow, ByVal nombreColumna As String)
        ' Verificar existencia de columna
        If Not dr.Table.Columns.Contains(nombreColumna) Then
            Throw New Exception($"La columna '{nombreColumna}' no existe en la consulta. La base de datos podría estar desactualizada.")
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Pairs an Integer id with a text.
    ''' </summary>
    Public Structure datoEntero
        Public Property id As Integer
        Public Property valor As String
        Public Sub New(ByVal unId As Integer, ByVal unValor As String)
            Me.id = unId
            Me.valor = unValor
        End Sub
    End Structure

    ''' <summary>
    ''' Same pair with a String id.
    ''' </summary>
    Public Structure datoCadena
        Public Property id As String
        Public Property valor As String
        Public Sub New(ByVal unId As String, ByVal unValor As String)
            Me.id = unId
            Me.valor = unValor
        End Sub
    End Structure

    ''' <summary>
    ''' Same pair with a nullable Boolean id, so one entry can stand for no value.
    ''' </summary>
    Public Structure datoBooleano
        Public Property id As Boolean?
        Public Property valor As String
        Public Sub New(ByVal unId As Boolean?, ByVal unValor As String)
            Me.id = unId
            Me.valor = unValor
        End Sub
    End Structure

End Class
