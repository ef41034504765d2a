Imports System.IO
Imports OfficeOpenXml

''' <summary>
''' Checks the export helpers of FuncUtiles by writing into a fresh temporary folder and reading the
''' files back. Dispose deletes that folder and clears the VirtualUI download variable. Grilla
''' builds a shared DataGridView with four columns, one of them hidden, and two rows, one of which
''' holds quotes and a semicolon. Each call that shows dialogs runs inside EnPantalla. Before it, a
''' Responder call lists the file choice (Elegir) and the button presses (Pulsar) in the order that
''' call needs them. Spreadsheets are read back through EPPlus with Celdas, and CSV and text files
''' as raw text or bytes.
''' </summary>
Public Class ExportacionesTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own uniquely named folder.
    ''' </summary>
    Private ReadOnly carpeta As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The variable is process-wide, so it is cleared here; otherwise later tests would also
        ' see VirtualUI as active.
        Environment.SetEnvironmentVariable("VIRTUALUI_DOWNLOAD_DIR", Nothing)
        Directory.Delete(carpeta, True)
    End Sub

    Private Function Ruta(nombre As String) As String
        Return Path.Combine(carpeta, nombre)
    End Function

    ''' <summary>
    ''' conFilaNueva keeps the grid's new-row placeholder. In the CSV outputs it appears as an empty
    ''' row ";;;" when exports include it.
    ''' </summary>
    Friend Shared Function Grilla(Optional conFilaNueva As Boolean = False) As DataGridView
        Dim dgv As New DataGridView With {.AllowUserToAddRows = conFilaNueva}
        dgv.Columns.Add("Codigo", "Código")
        dgv.Columns.Add("Descripcion", "Descripción")
        dgv.Columns.Add("Precio", "Precio")
        dgv.Columns.Add("Oculta", "Oculta")
        dgv.Columns("Oculta").Visible = False
        dgv.Rows.Add("001", "Tornillo", 12.5D, "x")
        dgv.Rows.Add("002", "Tuerca ""M8""; zincada", 3D, "y")
        Return dgv
    End Function

    ''' <summary>
    ''' Reads the used range from A1 to the last used cell as a zero-based 2-D array, so c(0, 1) is
    ''' cell B1.
    ''' </summary>
    Private Shared Function Celdas(archivo As String) As Object(,)
        Using paquete As New ExcelPackage(New FileInfo(archivo))
            Dim hoja = paquete.Workbook.Worksheets.First()
            Return CType(hoja.Cells(1, 1, hoja.Dimension.End.Row, hoja.Dimension.End.Column).Value, Object(,))
        End Using
    End Function

    <Fact>
    Public Sub UnaGrillaAExcelConEPPlus()
        ' cancelado starts True, so the later assert proves that the second call, whose dialog is
        ' cancelled, returned False.
        Dim ok As Boolean, cancelado As Boolean = True
        EnPantalla(Sub()
                       Responder(Elegir(Ruta("grilla.xlsx")))
                       ok = FuncUtiles.DataGridView2Excel(Grilla(True))
                       Responder(Pulsar("Cancel"))
                       cancelado = FuncUtiles.DataGridView2Excel(Grilla())
                   End Sub)
        Assert.True(ok)
        Assert.False(cancelado)
        Dim c = Celdas(Ruta("grilla.xlsx"))
        ' Three rows and three columns: the header and the two data rows, without the hidden
        ' Oculta column or the new-row placeholder that Grilla(True) adds.
        Assert.Equal({3, 3}, {c.GetLength(0), c.GetLength(1)})
        Assert.Equal("Descripción", c(0, 1))
        Assert.Equal("Tuerca ""M8""; zincada", c(2, 1))
        Assert.Equal(12.5, CDbl(c(1, 2)))
        Using paquete As New ExcelPackage(New FileInfo(Ruta("grilla.xlsx")))
            ' Cell C2 holds the first price, 12.5, and is expected to carry the two-decimal
            ' format.
            Assert.Equal("0.00", paquete.Workbook.Worksheets.First().Cells(2, 3).Style.Numberformat.Format)
        End Using
    End Sub

    <Fact>
    Public Sub UnaTablaAXmlConLosTitulosDeLaGrilla()
        Dim tabla As New DataTable("Articulos")
        tabla.Columns.Add("codigo")
        tabla.Columns.Add("nombre")
        tabla.Rows.Add("001", "Tornillo")
        Dim dgv As New DataGridView With {.AutoGenerateColumns = False}
        dgv.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "codigo", .HeaderText = "Codigo", .Visible = False})
        dgv.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "nombre", .HeaderText = "Articulo"})
        EnPantalla(Sub()
                       Responder(Elegir(Ruta("tabla.xml")), Pulsar("OK"))
                       FuncUtiles.DataGridView2Excel(tabla, dgv)
                   End Sub)
        Dim leido As New DataSet
        leido.ReadXml(Ruta("tabla.xml"))
        ' The hidden codigo column is left out, and nombre is written under the grid's header text
        ' Articulo.
        Assert.Equal({"Articulo"}, leido.Tables(0).Columns.Cast(Of DataColumn).Select(Function(col) col.ColumnName))
        Assert.Equal("Tornillo", leido.Tables(0).Rows(0)(0))
        ' The caller's DataTable must still have both columns after the export.
        Assert.Equal(2, tabla.Columns.Count)
    End Sub

    <Fact>
    Public Sub TituloGrillasYPiesPorExcel()
        EnPantalla(Sub()
                       Responder(Elegir(Ruta("listado.xls")))
                       FuncUtiles.DataGridView2Excel(Grilla(), "listado", "Lista de precios", "Fin de la lista")
                       Responder(Elegir(Ruta("dos.xls")))
                       FuncUtiles.DataGridView2Excel("Dos grillas", Grilla(), Grilla(), "Pie uno", "Pie dos")
                       Dim conCasilla = Grilla()
                       conCasilla.Columns.Insert(0, New DataGridViewCheckBoxColumn With {.HeaderText = "Activo"})
                       conCasilla.Rows(0).Cells(0).Value = True
                       conCasilla.Rows(1).Cells(0).Value = DBNull.Value
                       Responder(Elegir(Ruta("casillas.xls")))
                       FuncUtiles.DataGridView2Excel(conCasilla, "casillas", "", "")
                   End Sub)
        Dim c = Celdas(Ruta("listado.xls"))
        Assert.Equal("Lista de precios", c(0, 0))
        Assert.Equal({"Código", "Descripción", "Precio"}, {c(1, 0), c(1, 1), c(1, 2)})
        ' In this export the price is expected as the text 12,5, while the EPPlus export above
        ' keeps 12.5 as a number.
        Assert.Equal({"001", "Tornillo", "12,5"}, {c(2, 0), c(2, 1), c(2, 2)})
        ' Row index 3 stays empty, so the footer comes one row after the last data row.
        Assert.Equal("Fin de la lista", c(4, 0))
        Using paquete As New ExcelPackage(New FileInfo(Ruta("listado.xls")))
            Dim hoja = paquete.Workbook.Worksheets.First()
            Assert.True(hoja.Cells(1, 1).Style.Font.Bold)
            Assert.True(hoja.Cells(1, 1).Merge)
            Assert.True(hoja.Cells(2, 2).Style.Font.Bold)
            Assert.Equal("0", hoja.Cells(3, 3).Style.Numberformat.Format)
        End Using
        Dim d = Celdas(Ruta("dos.xls"))
        ' Layout of two grids in column A: the title, then each grid's header, its two rows and
        ' its own footer, with one empty row between the grids.
        Assert.Equal({"Dos grillas", "Código", "001", "002", "Pie uno", Nothing, "Código", "001", "002", "Pie dos"}, Enumerable.Range(0, 10).Select(Function(i) d(i, 0)))
        Dim e = Celdas(Ruta("casillas.xls"))
        ' The checked box of the first row is expected as X, on the same row as code 001.
        Assert.Equal({"X", "001", "002"}, {e(1, 0), e(1, 1), e(2, 1)})
    End Sub

    <Fact>
    Public Sub CsvDeGrillasTelerikYListas()
        Dim rad As New Telerik.WinControls.UI.RadGridView
        rad.Columns.Add(New Telerik.WinControls.UI.GridViewDataColumn("Stock_Actual", "Actual"))
        rad.Columns.Add(New Telerik.WinControls.UI.GridViewDataColumn("Nota") With {.IsVisible = False})
        rad.Columns.Add(New Telerik.WinControls.UI.GridViewDataColumn("Articulo"))
        ' The expected header comes from the column Name, with its underscore shown as " - ", not
        ' from the HeaderText "Actual". The hidden Nota column is left out.
        rad.Rows.Add(5, "oculta", "Tuerca; M8")
        EnPantalla(Sub()
                       Responder(Elegir(Ruta("todo.csv")), Pulsar("OK"))
                       FuncUtiles.ExportToCSV(Grilla(True))
                       Responder(Elegir(Ruta("visibles.csv")))
                       Assert.True(FuncUtiles.ExportDataGridViewToCSV(Grilla(True), "visibles"))
                       Responder(Elegir(Ruta("telerik.csv")), Pulsar("OK"))
                       FuncUtiles.ExportRadGridViewToCSV(rad)
                   End Sub)
        ' ExportToCSV keeps the hidden column and the placeholder row and quotes nothing. The
        ' final newline makes the last split element empty.
        Assert.Equal({"Código;Descripción;Precio;Oculta", "001;Tornillo;12,5;x", "002;Tuerca ""M8""; zincada;3;y", ";;;", ""}, File.ReadAllText(Ruta("todo.csv")).Split({Environment.NewLine}, StringSplitOptions.None))
        Dim bytes = File.ReadAllBytes(Ruta("visibles.csv"))
        ' These bytes are the UTF-8 byte order mark, expected at the start of the file.
        Assert.Equal({&HEF, &HBB, &HBF}, bytes.Take(3).Select(Function(b) CInt(b)))
        ' Only visible columns and real rows are kept. The field with a quote and a semicolon is
        ' wrapped in quotes, and its inner quotes are doubled.
        Assert.Equal({"Código;Descripción;Precio", "001;Tornillo;12,5", "002;""Tuerca """"M8""""; zincada"";3"}, File.ReadAllLines(Ruta("visibles.csv")))
        Assert.Equal({"Stock - Actual;Articulo", "5;""Tuerca; M8"""}, File.ReadAllLines(Ruta("telerik.csv")))
        Assert.Equal("Exportación", Vistos.Last())
    End Sub

    <Fact>
    Public Sub CrearCsvYArchivosDeTexto()
        Dim celdas As New List(Of ObjetoFilaCsv) From {
            New ObjetoFilaCsv With {.columnaNombre = "Codigo", .columnaOrden = 1, .filaOrden = 0, .valor = "001"},
            New ObjetoFilaCsv With {.columnaNombre = "Nombre", .columnaOrden = 2, .filaOrden = 0, .valor = "Tornillo"},
            New ObjetoFilaCsv With {.columnaNombre = "Codigo", .columnaOrden = 1, .filaOrden = 2, .valor = "003"}}
        ' With an empty separator the expected text uses ";". Rows 0 and 2 give a blank line for
        ' the missing row 1. Row 2 has only Codigo, so it reads just "003".
        Assert.Equal("Codigo;Nombre" & vbCrLf & "001;Tornillo" & vbCrLf & vbCrLf & "003", FuncUtiles.CrearArchivoCsv(celdas, "", False, "", ""))
        ' With "," as separator, the decimal shows as 12.5 and the semicolon inside a value is
        ' kept. The placeholder row is absent because Grilla() has none.
        Assert.Equal("001,Tornillo,12.5,x" & vbCrLf & "002,Tuerca ""M8""; zincada,3,y", FuncUtiles.CrearArchivoCsv(Grilla(), ",", False, "", ""))
        ' With ";" as separator, a ";" inside a value becomes "." and the decimal becomes 12,5.
        Assert.Equal("001;Tornillo;12,5;x" & vbCrLf & "002;Tuerca ""M8"". zincada;3;y" & vbCrLf & ";;;", FuncUtiles.CrearArchivoCsv(Grilla(True), ";", False, "", ""))

        EnPantalla(Sub()
                       ' The saving call needs three answers, in this order: OK, then the file
                       ' choice, then OK. ".csv" is added to the chosen name, as the later read of
                       ' precios.csv shows.
                       Responder(Pulsar("OK"), Elegir(Ruta("precios")), Pulsar("OK"))
                       FuncUtiles.CrearArchivoCsv(Grilla(), ";", True, "Lista de precios", "precios")
                       Responder(Pulsar("OK"), Elegir(Ruta("nota")), Pulsar("OK"))
                       FuncUtiles.CrearArchivoTxt("Nota", "Entregar el lunes", "nota")
                       Responder(Pulsar("OK"), Elegir(Ruta("latin")), Pulsar("OK"))
                       ' With ISO-8859-1, the "ó" of Camión is one byte, 0xF3, so the file holds
                       ' six bytes; the "dat" extension replaces txt.
                       FuncUtiles.CrearArchivoTxt("Nota", "Camión", "latin", "dat", Text.Encoding.GetEncoding("iso-8859-1"))
                   End Sub)
        Assert.Equal("001;Tornillo;12,5;x" & vbCrLf & "002;Tuerca ""M8"". zincada;3;y", File.ReadAllText(Ruta("precios.csv")))
        Assert.Equal("Entregar el lunes", File.ReadAllText(Ruta("nota.txt")))
        Assert.Equal({&H43, &H61, &H6D, &H69, &HF3, &H6E}, File.ReadAllBytes(Ruta("latin.dat")).Select(Function(b) CInt(b)))

        Dim sub1 = Ruta("sub")
        ' This overload creates the subfolder and gives log.txt when the extension is empty, and
        ' it returns a message with the full path.
        Assert.Equal("Se ha creado el archivo: " & Path.Combine(sub1, "log.txt"), FuncUtiles.CrearArchivoTxt(False, "", sub1, "uno", "log", "", Nothing, False))
        Dim ubicacion As String = ""
        ' The expected "uno dos" shows that this call adds to the existing log instead of
        ' replacing it. ubicacion receives the file's path.
        FuncUtiles.CrearArchivoTxt(False, "", sub1, " dos", "log", ".txt", Nothing, False, True, ubicacion)
        Assert.Equal("uno dos", File.ReadAllText(ubicacion))

        ' The name's "/" becomes "-" and ":" becomes a space, so "Factura 01/02:3.pdf" is saved as
        ' "Factura 01-02 3.pdf".
        FuncUtiles.DescargarPDF({37, 80, 68, 70}, carpeta, False, "Factura 01/02:3.pdf")
        Assert.Equal("%PDF", File.ReadAllText(Ruta("Factura 01-02 3.pdf")))
    End Sub

    <Fact>
    Public Sub BajoVirtualUIElArchivoExportadoSeDescarga()
        Dim descargas = Directory.CreateDirectory(Ruta("descargas")).FullName
        ' Pointing the variable at an existing folder makes VirtualUI report Active.
        Environment.SetEnvironmentVariable("VIRTUALUI_DOWNLOAD_DIR", descargas)
        EnPantalla(Sub()
                       Responder(Elegir(Ruta("ordenes.csv")))
                       FuncUtiles.ExportDataGridViewToCSV(Grilla())
                   End Sub)
        ' The exported file must also be copied, unchanged and under the same name, into the
        ' download folder.
        Assert.Equal(File.ReadAllText(Ruta("ordenes.csv")), File.ReadAllText(Path.Combine(descargas, "ordenes.csv")))
    End Sub
End Class
