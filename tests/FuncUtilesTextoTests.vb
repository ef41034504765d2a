''' <summary>
''' Tests the FuncUtiles helpers directly, using a TextBox only to feed typed keys. They cover
''' document number checks (invoices, CUIT, CBU, RUC, cards, EAN codes, email), text cleaning and
''' padding, numbers in Spanish words, keyed decimal and coded price input, date ranges and path
''' parts. Several expectations assume a comma decimal separator, as in "12,50" and "250,75", and
''' the date-range tests depend on Date.Today.
''' </summary>
Public Class DocumentosTests
    <Fact>
    Public Sub FacturasYRecibosConPuntoDeVentaGuionYNumero()
        ' The format is four digits, a hyphen and eight digits. Seven digits, or a space instead
        ' of the hyphen, fail.
        Assert.True(FuncUtiles.FacturaNroValido("0001-00000123"))
        Assert.False(FuncUtiles.FacturaNroValido("0001-0000123"))
        Assert.False(FuncUtiles.FacturaNroValido("0001 00000123"))
        Assert.True(FuncUtiles.ReciboNroValido("0002-00004567"))
        ' A letter in the point-of-sale part fails.
        Assert.False(FuncUtiles.ReciboNroValido("00A2-00004567"))
    End Sub

    <Fact>
    Public Sub CuitPorModulo11()
        ' Modulo 11 with weights 5,4,3,2,7,6,5,4,3,2. The first ten digits give 148; 148 mod 11 is
        ' 5, and 11 − 5 = 6, the last digit.
        Assert.True(FuncUtiles.CuitValido("20-12345678-6"))
        ' Hyphens and surrounding spaces are tolerated.
        Assert.True(FuncUtiles.CuitValido(" 20123456786 "))
        Assert.False(FuncUtiles.CuitValido("20-12345678-5"))
        ' Only ten digits, or a letter among them, fail.
        Assert.False(FuncUtiles.CuitValido("20-1234567-6"))
        Assert.False(FuncUtiles.CuitValido("20-1234567A-6"))
    End Sub

    <Fact>
    Public Sub ElCbuCalculadoEsValidoYUnDigitoCambiadoNo()
        ' Takes bank, branch and account. The first block is 011, 0001 and check digit 3: weights
        ' 7,1,3,9,7,1,3 on 0110001 sum to 7, and 10 − 7 = 3.
        Dim cbu = FuncUtiles.CalcularCbu("011", "0001", "0000012345")
        Assert.Equal(22, cbu.Length)
        Assert.StartsWith("01100013", cbu)
        Assert.True(FuncUtiles.CbuValido(cbu))
        ' Changing the last digit breaks the second block's check.
        Assert.False(FuncUtiles.CbuValido(cbu.Substring(0, 21) & ((CInt(cbu.Substring(21)) + 1) Mod 10)))
        ' Changing the eighth digit, the first block's check digit, fails.
        Assert.False(FuncUtiles.CbuValido("0110001" & "4" & cbu.Substring(8)))
        ' 21 digits fail on length.
        Assert.False(FuncUtiles.CbuValido("011000130000001234567"))
        ' A two-digit bank, or a letter in the branch, gives an empty string rather than an error.
        Assert.Equal("", FuncUtiles.CalcularCbu("11", "0001", "0000012345"))
        Assert.Equal("", FuncUtiles.CalcularCbu("011", "000A", "0000012345"))
    End Sub

    <Fact>
    Public Sub RucConDigitoVerificador()
        ' Weights go upward from 2 starting at the rightmost digit: 3·2 + 2·3 + 1·4 = 16, 16 mod
        ' 11 = 5, and 11 − 5 = 6.
        Assert.Equal(6, FuncUtiles.GetDigitoVerificador("123"))
        ' Eleven digits show the weights going back to 2 after 11: the sum is 292, 292 mod 11 = 6,
        ' and 11 − 6 = 5.
        Assert.Equal(5, FuncUtiles.GetDigitoVerificador("12345678901"))
        Assert.True(FuncUtiles.RUCValido("A1234567-3"))
        ' 4500100 sums to 71, and 71 mod 11 = 5, so the check digit is 6. Spaces inside the base
        ' are tolerated.
        Assert.True(FuncUtiles.RUCValido("4500100-6"))
        Assert.True(FuncUtiles.RUCValido("4500 100-6"))
        Assert.False(FuncUtiles.RUCValido("4500100-5"))
        ' A missing or non-numeric check digit fails.
        Assert.False(FuncUtiles.RUCValido("4500100-"))
        Assert.False(FuncUtiles.RUCValido("4500100-X"))
    End Sub

    <Fact>
    Public Sub TarjetasPorLuhn()
        ' Spaces are allowed; changing the last digit breaks the Luhn sum.
        Assert.True(FuncUtiles.EsCCValido("4111 1111 1111 1111"))
        Assert.False(FuncUtiles.EsCCValido("4111 1111 1111 1112"))
        ' Eight zeros are rejected although their Luhn sum is 0, so the checksum is not the only
        ' rule.
        Assert.False(FuncUtiles.EsCCValido("0000 0000"))
        Assert.True(FuncUtiles.EsCCValido("5895000000000001"))
        Assert.False(FuncUtiles.EsCCValido("123"))
    End Sub

    <Fact>
    Public Sub CodigosDeBarrasEan()
        ' For 4006381333931, the first twelve digits weighted 1,3,1,3… sum to 89, so the check
        ' digit is 10 − 9 = 1.
        Assert.Equal(1, FuncUtiles.GenerarValidacionCodigo("4006381333931"))
        Assert.True(FuncUtiles.CodigoBarraValido("4006381333931"))
        Assert.False(FuncUtiles.CodigoBarraValido("4006381333932"))
        ' An eight-digit code is also accepted: weights 3,1 on 9638507 give 86, so the check digit
        ' is 4.
        Assert.True(FuncUtiles.CodigoBarraValido("96385074"))
        ' Empty input is invalid rather than an error.
        Assert.False(FuncUtiles.CodigoBarraValido(""))
    End Sub

    <Fact>
    Public Sub DireccionesDeCorreo()
        Assert.True(FuncUtiles.ValidateEmail("ventas@empresa.com.ar"))
        Assert.False(FuncUtiles.ValidateEmail("ventas.empresa.com.ar"))
    End Sub
End Class

Public Class TextosTests
    <Fact>
    Public Sub LimpiarYFormarTextos()
        ' Wraps at 10 characters on word boundaries. Each line keeps its trailing space before
        ' vbCrLf; the last line has none.
        Assert.Equal("aaaa bbbb " & vbCrLf & "cccc dddd " & vbCrLf & "eeee ffff " & vbCrLf & "gggg hhhh", FuncUtiles.cutString("aaaa bbbb cccc dddd eeee ffff gggg hhhh", 10))
        ' The marker counts toward the limit: 3 letters plus "..." make 6.
        Assert.Equal("abc...", FuncUtiles.TruncarTexto("abcdefghij", 6, "..."))
        Assert.Equal("abcdef", FuncUtiles.TruncarTexto("abcdefg", 6, "..."))
        ' A limit of 0 leaves the text as it is.
        Assert.Equal("abc", FuncUtiles.TruncarTexto("abc", 0))
        ' Sin_Acentos drops acute accents but keeps ñ and Ü; SinCaracteresEspeciales folds those
        ' too.
        Assert.Equal("Camion ñandu Ü", FuncUtiles.Sin_Acentos("Camión ñandú Ü"))
        Assert.Equal("Camion nandu U", FuncUtiles.SinCaracteresEspeciales("Camión ñandú Ü"))
        ' The colon and question mark are dropped and the space is kept.
        Assert.Equal("Factura A.pdf", FuncUtiles.SinCaracteresInvalidos("Factura: A?.pdf"))
        ' The emoji and $ are removed along with the spaces around them, and ñ becomes n.
        Assert.Equal("Hola senor", FuncUtiles.CleanAndNormalize("Hola señor 😀 $"))
        ' Nothing gives an empty string.
        Assert.Equal("", FuncUtiles.RemoveAccents(Nothing))
        ' The line break and the spaces left by removed symbols collapse to single spaces.
        Assert.Equal("Precio 10 - oferta!", FuncUtiles.RemoveEmoticonsAndSpecialChars("Precio $10 ☀ -" & vbCrLf & "oferta!"))
        ' Pads on the left with zeros to length 3. With a fill character and False it pads on the
        ' right, and longer input is cut to its first 3 characters.
        Assert.Equal("007", FuncUtiles.CerosAIzq("7", 3))
        Assert.Equal("7**", FuncUtiles.CerosAIzq("7", 3, "*", False))
        Assert.Equal("123", FuncUtiles.CerosAIzq("12345", 3))
        Assert.Equal("1,2,3", FuncUtiles.ListaToString(New List(Of Integer) From {1, 2, 3}))
        ' Every search word must appear, in any order and case, possibly inside a word: "torn"
        ' matches "Tornillo".
        Assert.True(FuncUtiles.ContienePalabras("Tornillo largo de acero", "ACERO torn"))
        Assert.False(FuncUtiles.ContienePalabras("Tornillo largo", "tuerca"))
        ' The third argument splits the search words; the searched text keeps its own punctuation.
        Assert.True(FuncUtiles.ContienePalabras("Tornillo;largo", "largo|torn", "|"))
        Assert.True(FuncUtiles.ContienePalabras("grande-rojo", "rojo, grande", ", "))
        ' Only leading digits count, so text starting with a letter gives 0.
        Assert.Equal(12, FuncUtiles.ParteNumerica("12abc"))
        Assert.Equal(0, FuncUtiles.ParteNumerica("abc12"))
        Assert.Equal("HOLA_MUNDO", FuncUtiles.ConvertStringToUppercaseAndUnderscore("hola mundo"))
        ' A pattern in braces is used as a date format. Text with no braces falls back to "Vto. "
        ' with dd-MM-yyyy.
        Assert.Equal("Vence 05/03/2026", FuncUtiles.FormatoStringFechaVtoFactura(New Date(2026, 3, 5), "Vence {dd/MM/yyyy}"))
        Assert.Equal("Vto. 05-03-2026", FuncUtiles.FormatoStringFechaVtoFactura(New Date(2026, 3, 5), "sin formato"))
    End Sub

    <Fact>
    Public Sub Md5CuotasYAnchoDeTexto()
        ' MD5 of "abc" as lowercase hex.
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", FuncUtiles.generarMD5("abc"))
        ' The first installment takes the rounding remainder: 100 / 3 gives 33.33, and 100 − 2 ×
        ' 33.33 = 33.34.
        Assert.Equal(33.34D, FuncUtiles.PrimerCuota(100, 3))
        Assert.Equal(100D, FuncUtiles.PrimerCuota(100, 3) + 2 * 33.33D)
        Dim fuente As New Font(FontFamily.GenericSansSerif, 10)
        ' Only relative widths are compared, since measured pixels depend on the installed font.
        Assert.True(FuncUtiles.getAnchoString("Tornillo largo", fuente) > FuncUtiles.getAnchoString("Tornillo", fuente))
    End Sub

    <Fact>
    Public Sub AtajosDeTeclado()
        ' Modifiers must match exactly: Ctrl+S alone does not satisfy Ctrl+Shift+S.
        Assert.True(FuncUtiles.PresionoTeclas(New KeyEventArgs(Keys.Control Or Keys.Shift Or Keys.S), "Ctrl+Shift+S"))
        Assert.False(FuncUtiles.PresionoTeclas(New KeyEventArgs(Keys.Control Or Keys.S), "Ctrl+Shift+S"))
        ' "Del" stands for Keys.Delete, and key names match regardless of case.
        Assert.True(FuncUtiles.PresionoTeclas(New KeyEventArgs(Keys.Delete), "Del"))
        Assert.True(FuncUtiles.PresionoTeclas(New KeyEventArgs(Keys.Alt Or Keys.F5), "alt+f5"))
    End Sub

    <Fact>
    Public Sub VerificarColumnaFallaSiFalta()
        Dim tabla As New DataTable
        tabla.Columns.Add("codigo")
        Dim fila = tabla.NewRow()
        ' An existing column gives Nothing; a missing one throws with the column name in the
        ' message.
        Assert.Null(FuncUtiles.VerificarColumna(fila, "codigo"))
        Assert.Contains("precio", Assert.ThrowsAny(Of Exception)(Function() FuncUtiles.VerificarColumna(fila, "precio")).Message)
    End Sub
End Class

Public Class ImportesTests
    <Theory>
    <InlineData("0", "")>
    <InlineData("1", "uno ")>
    <InlineData("21", "veintiuno ")>
    <InlineData("100", "cien ")>
    <InlineData("101", "ciento uno ")>
    <InlineData("1000", "un mil ")>
    <InlineData("21000", "veintiun mil ")>
    <InlineData("1000000", "un millón ")>
    <InlineData("2500000", "dos millones quinientos mil ")>
    <InlineData("250,75", "doscientos cincuenta con 75/100")>
    <InlineData("-16", "menos dieciseis ")>
    <InlineData("1000000000", "")>
    Public Sub NumerosEnLetras(numero As String, letras As String)
        ' Results end with a space, except the empty results for 0 and 1000000000 and decimals
        ' written as "con NN/100". 21000 uses the short form "veintiun".
        Assert.Equal(letras, FuncUtiles.Numero2Letras(numero))
    End Sub

    <Fact>
    Public Sub PesosYCentavos()
        ' The exact strings include doubled spaces, so any change in spacing fails these.
        Assert.Equal("veinticinco  pesos con diez  centavos", FuncUtiles.Numero2LetrasPesosYCentavos(25.1D))
        Assert.Equal("veinticinco  pesos con  un centavo", FuncUtiles.Numero2LetrasPesosYCentavos(25.01D))
        Assert.Equal("un peso  cero centavos", FuncUtiles.Numero2LetrasPesosYCentavos(1D))
        Assert.Equal("50", FuncUtiles.ObtenerDec(12.5D))
        ' Truncates instead of rounding: 1.239 gives "23".
        Assert.Equal("23", FuncUtiles.ObtenerDec(1.239D))
        ' A whole number gives "00".
        Assert.Equal("00", FuncUtiles.ObtenerDec(3D))
    End Sub

    <Fact>
    Public Sub LasTeclasDeUnCampoNumerico()
        Dim caja As New TextBox With {.Text = "12"}
        caja.Select(caja.TextLength, 0)
        ' With no comma yet, a typed period becomes a comma.
        Assert.Equal(","c, FuncUtiles.contDecimal(caja, "."c))
        caja.Text = "12,3"
        caja.Select(caja.TextLength, 0)
        ' A second comma is refused with ChrW(0), while digits are still allowed up to two
        ' decimals.
        Assert.Equal(ChrW(0), FuncUtiles.contDecimal(caja, ","c))
        Assert.Equal("4"c, FuncUtiles.contDecimal(caja, "4"c))
        caja.Text = "12,34"
        caja.Select(caja.TextLength, 0)
        ' With two decimals already and the caret at the end, further digits and commas are
        ' refused.
        Assert.Equal(ChrW(0), FuncUtiles.contDecimal(caja, "5"c))
        Assert.Equal(ChrW(0), FuncUtiles.contDecimal(caja, ","c))
        caja.Text = "12"
        caja.Select(caja.TextLength, 0)
        ' With the extra True argument, a comma is refused even though the text has none.
        Assert.Equal(ChrW(0), FuncUtiles.contDecimal(caja, ","c, True))
        Assert.Equal(ChrW(0), FuncUtiles.contDecimal(caja, "x"c))
        Assert.Equal("7"c, FuncUtiles.contDecimal(caja, "7"c))
        caja.SelectAll()
        ' With all text selected, a minus sign is accepted and the selection is cleared, leaving
        ' the box empty.
        Assert.Equal("-"c, FuncUtiles.contDecimal(caja, "-"c))
        Assert.Equal("", caja.Text)
        Assert.Equal(ChrW(0), FuncUtiles.contDecimalSigno(caja, "-"c, True))
    End Sub

    <Fact>
    Public Sub PreciosCodificados()
        Assert.Equal("MAIS,I", FuncUtiles.codTalraRo(1250.5D))
        Assert.Equal("JU,O", FuncUtiles.codJulioCesar(12.5D))
        ' 12.5D and 12,50 differ only in the scale Decimal keeps. The second has two decimals, so
        ' its trailing zero is encoded as a further letter.
        Assert.Equal("JU,OR", FuncUtiles.codJulioCesar(Decimal.Parse("12,50")))
        Assert.Equal("-J", FuncUtiles.codJulioCesar(-1D))
        ' Decoding accepts lowercase letters.
        Assert.Equal(12.5D, FuncUtiles.JulioCesarADecimal("ju,or"))
        ' Negative values round-trip through encoding and decoding.
        Assert.Equal(-7.25D, FuncUtiles.JulioCesarADecimal(FuncUtiles.codJulioCesar(-7.25D)))
        ' Both period and comma are accepted as the separator. Two separators, a letter outside
        ' the code, or three decimals fail.
        Assert.True(FuncUtiles.JulioCesarValido("JU.O"))
        Assert.True(FuncUtiles.JulioCesarValido("JU,OR"))
        Assert.False(FuncUtiles.JulioCesarValido("JU,O,R"))
        Assert.False(FuncUtiles.JulioCesarValido("JX"))
        Assert.False(FuncUtiles.JulioCesarValido("J,URS"))
        Dim caja As New TextBox With {.Text = "JU,OR"}
        caja.Select(caja.TextLength, 0)
        ' After two coded decimals, any further letter or separator is refused.
        Assert.Equal(ChrW(0), FuncUtiles.controlarJulioCesar(caja, "s"c))
        Assert.Equal(ChrW(0), FuncUtiles.controlarJulioCesar(caja, "."c))
        caja.Text = "JU"
        caja.Select(caja.TextLength, 0)
        ' With no separator yet, a period becomes a comma. Letters are uppercased, and letters
        ' outside the code are refused.
        Assert.Equal(","c, FuncUtiles.controlarJulioCesar(caja, "."c))
        Assert.Equal("O"c, FuncUtiles.controlarJulioCesar(caja, "o"c))
        Assert.Equal(ChrW(0), FuncUtiles.controlarJulioCesar(caja, "x"c))
    End Sub
End Class

Public Class FechasYRutasTests
    <Fact>
    Public Sub RangosDeFechas()
        Dim dia As New Date(2026, 3, 5, 14, 30, 0)
        ' Start of day drops the time and end of day is 23:59:59, while the first day of the month
        ' keeps the time of day.
        Assert.Equal(New Date(2026, 3, 5), FuncUtiles.FechaHoraDesdeInicio(dia))
        Assert.Equal(New Date(2026, 3, 5, 23, 59, 59), FuncUtiles.FechaHoraHastaFin(dia))
        Assert.Equal(New Date(2026, 3, 1, 14, 30, 0), FuncUtiles.getPrimerDiaDelMes(dia))
        ' Leap year: February 2024 ends on the 29th.
        Assert.Equal(New Date(2024, 2, 29), FuncUtiles.getUltimoDiaDelMes(New Date(2024, 2, 10)))
        ' When month and year match, the start shortens to its day. Different months spell out
        ' both dates, and equal dates give a single date.
        Assert.Equal("Del 01 al 15 de marzo del 2026", FuncUtiles.DesdeHastaToLongDateString(New Date(2026, 3, 1), New Date(2026, 3, 15)))
        Assert.Equal("Del 28 de febrero al 15 de marzo del 2026", FuncUtiles.DesdeHastaToLongDateString(New Date(2026, 2, 28), New Date(2026, 3, 15)))
        Assert.Equal("15 de marzo del 2026", FuncUtiles.DesdeHastaToLongDateString(New Date(2026, 3, 15), New Date(2026, 3, 15)))
        ' Input is in hours: 50 hours are 2 days and 2 hours. Results start with a space unless a
        ' prefix is given, except the result for 0.
        Assert.Equal(" 2 días, 2 horas", FuncUtiles.FechasAmigables(50))
        Assert.Equal("Hace 1 día", FuncUtiles.FechasAmigables(24, "Hace"))
        ' 750 hours (about 31 days) read as more than a month; 17280 hours are 720 days.
        Assert.Equal(" más de 1 mes", FuncUtiles.FechasAmigables(750))
        Assert.Equal(" 2 años", FuncUtiles.FechasAmigables(17280))
        Assert.Equal("menos de una hora", FuncUtiles.FechasAmigables(0))
    End Sub

    <Fact>
    Public Sub SemanasYDiasHaciaAtras()
        Dim desde, hasta As Date
        ' Counts back 7 days from today and ends today.
        FuncUtiles.GetDesdeHastaEnDias(7, desde, hasta)
        Assert.Equal(Date.Today.AddDays(-7), desde)
        Assert.Equal(Date.Today, hasta)
        FuncUtiles.GetDesdeHasta(1, desde, hasta)
        ' From a Monday to the Saturday of the following week, 12 days apart.
        Assert.Equal(DayOfWeek.Monday, desde.DayOfWeek)
        Assert.Equal(DayOfWeek.Saturday, hasta.DayOfWeek)
        Assert.Equal(12, (hasta - desde).Days)
        ' The week starting Sunday that contains today.
        FuncUtiles.GetDesdeHasta(DayOfWeek.Sunday, 0, desde, hasta)
        Assert.Equal(DayOfWeek.Sunday, desde.DayOfWeek)
        Assert.Equal(6, (hasta - desde).Days)
        Assert.InRange(Date.Today, desde, hasta)
        FuncUtiles.GetDesdeHasta(-1, desde, hasta)
        ' A negative argument makes the range start today.
        Assert.Equal(Date.Today, desde)
    End Sub

    <Fact>
    Public Sub PartesDeUnaRuta()
        ' The directory keeps its trailing backslash, and only the last extension counts as the
        ' extension.
        Assert.Equal("C:\datos\", FuncUtiles.GetDirFromPath("C:\datos\factura.tar.gz"))
        Assert.Equal("factura.tar.gz", FuncUtiles.GetFileNameFromPath("C:\datos\factura.tar.gz"))
        Assert.Equal("factura.tar", FuncUtiles.GetFileNameWithoutExtFromPath("C:\datos\factura.tar.gz"))
        Assert.Equal(".gz", FuncUtiles.GetExtensionFromPath("C:\datos\factura.tar.gz"))
        ' No directory, or no extension, gives an empty string.
        Assert.Equal("", FuncUtiles.GetDirFromPath("factura.pdf"))
        Assert.Equal("", FuncUtiles.GetExtensionFromPath("C:\datos\factura"))
    End Sub
End Class
