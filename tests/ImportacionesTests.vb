Imports System.IO

Public Class ImportacionesTests
    Implements IDisposable

    ''' <summary>
    ''' Every test instance gets its own new temporary folder. Dispose deletes it recursively, so
    ''' files never carry over between tests.
    ''' </summary>
    Private ReadOnly carpeta As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(carpeta, True)
    End Sub

    Private Function Ruta(nombre As String) As String
        Return Path.Combine(carpeta, nombre)
    End Function

    <Fact>
    Public Sub UnCsvConPuntoYComa()
        ' The header holds a padded " Nombre ", and the first row has a fourth field. After it
        ' come a blank line and a last row with only two fields. Expected result: trimmed names,
        ' the extra field dropped, the blank line skipped, and DBNull for the missing Saldo.
        File.WriteAllText(Ruta("clientes.csv"), "Codigo; Nombre ;Saldo" & vbCrLf & "1;Ana;10,5;sobra" & vbCrLf & vbCrLf & "2; Eva" & vbCrLf, Text.Encoding.Default)
        ' archivo goes in as a bare name and must come back as the chosen full path, so ImportsCSV
        ' writes to the argument it receives.
        Dim ds As DataSet = Nothing, archivo As String = "clientes"
        EnPantalla(Sub()
                       Responder(Elegir(Ruta("clientes.csv")))
                       ds = FuncUtiles.ImportsCSV(archivo)
                   End Sub)
        Assert.Equal(Ruta("clientes.csv"), archivo)
        Dim tabla = ds.Tables("CSV_Table")
        Assert.Equal({"Codigo", "Nombre", "Saldo"}, tabla.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(2, tabla.Rows.Count)
        ' With ';' as the separator, "10,5" stays one text value instead of being split at the
        ' comma.
        Assert.Equal({"1", "Ana", "10,5"}, tabla.Rows(0).ItemArray)
        Assert.Equal("Eva", tabla.Rows(1)("Nombre"))
        Assert.Equal(DBNull.Value, tabla.Rows(1)("Saldo"))
    End Sub

    ''' <summary>A dBASE III file with fields CODIGO (C 4) and NOMBRE (C 10) and the given records.</summary>
    Private Shared Function Dbf(ParamArray registros As String()) As Byte()
        ' Header worked numbers: version byte 3 and three last-update bytes, then the record count
        ' as Int32. The header length is 32 + 2 × 32 + 1 = 97: the fixed part, two 32-byte field
        ' descriptors and a terminator. The record length is 1 + 4 + 10 = 15: a deletion flag plus
        ' both field widths. Twenty reserved bytes follow.
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms)
        w.Write(CByte(3)) : w.Write({CByte(126), CByte(3), CByte(5)})
        w.Write(registros.Length) : w.Write(CShort(32 + 2 * 32 + 1)) : w.Write(CShort(1 + 4 + 10))
        w.Write(New Byte(19) {})
        ' Each descriptor totals 32 bytes: a name NUL-padded to 11, type 'C', 4 reserved bytes,
        ' the length, zero decimals and 14 reserved bytes.
        For Each campo In {Tuple.Create("CODIGO", 4), Tuple.Create("NOMBRE", 10)}
            w.Write(Text.Encoding.ASCII.GetBytes(campo.Item1.PadRight(11, ChrW(0))))
            w.Write(CByte(AscW("C"c))) : w.Write(New Byte(3) {}) : w.Write(CByte(campo.Item2)) : w.Write(CByte(0)) : w.Write(New Byte(13) {})
        Next
        ' 0x0D closes the descriptor array; it is the +1 in the header length.
        w.Write(CByte(&HD))
        For Each registro In registros
            ' Records go in raw, with no separators, so each string must be exactly 15 characters.
            ' Code page 1252 keeps "Ñ" to one byte, which holds that length.
            w.Write(Text.Encoding.GetEncoding(1252).GetBytes(registro))
        Next
        ' 0x1A is the end-of-file marker of the dBASE format.
        w.Write(CByte(&H1A))
        Return ms.ToArray()
    End Function

    <Fact>
    Public Sub UnDbfSinControladorSeLeeSaltandoLosBorrados()
        ' The middle record's '*' flag marks it deleted, so only records 001 and 003 should come
        ' back, with their padding trimmed and "Ñ" decoded intact.
        File.WriteAllBytes(Ruta("articulos.dbf"), Dbf(" 001 Tornillo  ", "*002 Borrado   ", " 003 Tuerca Ñ  "))
        File.WriteAllBytes(Ruta("articulos.cdx"), {0})
        Dim ds As DataSet = Nothing
        EnPantalla(Sub()
                       Responder(Elegir(Ruta("articulos.dbf")))
                       ds = FuncUtiles.ImportarDBF()
                   End Sub)
        Dim tabla = ds.Tables("DBF_Table")
        Assert.Equal({"CODIGO", "NOMBRE"}, tabla.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal({"001", "Tornillo", "003", "Tuerca Ñ"}, tabla.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Cast(Of String)))
        Assert.False(File.Exists(Ruta("articulos.cdx")))
    End Sub

    <Fact>
    Public Sub ExcelPorOleDbCanceladoNoDevuelveNada()
        ' ds starts as a real DataSet, so the Null check proves Imports4Excel overwrote it.
        ' archivo still gains ".xls" even though the dialog was cancelled.
        Dim ds As DataSet = New DataSet, archivo = "precios"
        EnPantalla(Sub()
                       Responder(Pulsar("Cancel"))
                       ds = FuncUtiles.Imports4Excel(archivo)
                   End Sub)
        Assert.Null(ds)
        Assert.Equal("precios.xls", archivo)
    End Sub

    <Fact>
    Public Sub ElegirArchivosYCancelar()
        File.WriteAllText(Ruta("datos.txt"), "x")
        Dim elegido As String = "", cancelado As String = "x", csv As DataSet = New DataSet
        EnPantalla(Sub()
                       Responder(Elegir(Ruta("datos.txt")))
                       ' The filter list mixes "TXT" and "csv" casing, and the chosen path must
                       ' come back unchanged. A cancel with an empty filter list gives "" rather
                       ' than Nothing.
                       elegido = FuncUtiles.getPathFile("Elegir datos", "", New List(Of String) From {"TXT", "csv"})
                       Responder(Pulsar("Cancel"))
                       cancelado = FuncUtiles.getPathFile("Elegir datos", "", New List(Of String))
                       Responder(Pulsar("Cancel"))
                       ' csv starts non-null, so Nothing here proves that a cancelled
                       ' argument-less ImportsCSV returned Nothing.
                       csv = FuncUtiles.ImportsCSV()
                   End Sub)
        Assert.Equal(Ruta("datos.txt"), elegido)
        Assert.Equal("", cancelado)
        Assert.Null(csv)
    End Sub
End Class

Public Class AvisosTests
    <Fact>
    Public Sub FuncionNoHabilitadaImpresoraYRespaldo()
        ' Vistos is emptied first, so the index and count asserted below reflect only what this
        ' test shows.
        Vistos.Clear()
        Dim impresora As String = Nothing, sinCambio As String = Nothing
        ' The Mi_Empresa* files in the temp folder are listed before the backup and compared
        ' afterwards. A backup that leaves such a file behind makes the test fail.
        Dim temporales = Directory.GetFiles(Path.GetTempPath(), "Mi_Empresa*")
        EnPantalla(Sub()
                       Responder(Pulsar("OK"))
                       FuncUtiles.MostrarMensajeDefuncionNoImplementada()
                       ' This answer picks "Caja2" in the form's only combo box, then presses OK.
                       ' The chosen name is expected back, while a cancel returns the name that
                       ' was passed in.
                       Responder(Sub(f)
                                     Todos(Of ComboBox)(f).Single().SelectedItem = "Caja2"
                                     Pulsar("OK")(f)
                                 End Sub)
                       impresora = FuncUtiles.ConfigurarImpresora("Caja1")
                       Responder(Pulsar("Cancel"))
                       sinCambio = FuncUtiles.ConfigurarImpresora("Caja1")
                       Responder(Pulsar("OK"))
                       FuncUtiles.HacerBkp("root", "clave", "ventas", "Mi Empresa")
                   End Sub)
        Assert.Equal("Función no disponible", Vistos(0))
        Assert.Equal("Caja2", impresora)
        Assert.Equal("Caja1", sinCambio)
        Assert.Equal(4, Vistos.Count)
        Assert.Equal(temporales, Directory.GetFiles(Path.GetTempPath(), "Mi_Empresa*"))
    End Sub
End Class
