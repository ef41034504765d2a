' Stand-in for Microsoft.Office.Interop.Excel. Excel itself is a host program and is not rebuilt:
' the workbook keeps the cells it is given (values, bold, number formats, merges) and SaveAs writes
' them to the named file through EPPlus, so the file can be read back. Open and Visible show
' nothing here.
Imports System.IO
Imports OfficeOpenXml

''' <summary>
''' ApplicationClass sends Cells and Range to the sheet of the last workbook added; each Range
''' records values, number formats, bold and merges in its Worksheet's collections, and
''' Workbook.SaveAs replays them onto a new EPPlus sheet.
''' </summary>
Public Enum XlFileFormat
    xlWorkbookNormal = -4143
End Enum

Public Class ApplicationClass
    Public ReadOnly Property Workbooks As New Workbooks
    Public Property Visible As Boolean

    ''' <summary>No Excel process is started here, so there is nothing to close.</summary>
    Public Sub Quit()
    End Sub

    Private ReadOnly Property HojaActiva As Worksheet
        Get
            Return Workbooks.Ultimo.ActiveSheet
        End Get
    End Property

    Public ReadOnly Property Cells As Range
        Get
            Return HojaActiva.Cells
        End Get
    End Property

    Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        Get
            Return HojaActiva.Range(Cell1, Cell2)
        End Get
    End Property
End Class

Public Class Workbooks
    Private ReadOnly libros As New List(Of Workbook)

    Friend ReadOnly Property Ultimo As Workbook
        Get
            Return libros.Last()
        End Get
    End Property

    Public Function Add() As Workbook
        Dim libro As New Workbook
        libros.Add(libro)
        Return libro
    End Function

    Public Function Open(Filename As String) As Workbook
        ' Excel would open the named file; here Filename is ignored and a new, empty workbook is
        ' added.
        Return Add()
    End Function
End Class

Public Class Workbook
    Public ReadOnly Property ActiveSheet As Object = New Worksheet

    ''' <summary>
    ''' FileFormat is ignored and an Open XML package is always written, whatever the extension,
    ''' where Excel writes the format asked for.
    ''' </summary>
    Public Sub SaveAs(Filename As Object, FileFormat As XlFileFormat)
        Dim hoja As Worksheet = ActiveSheet
        Using paquete As New ExcelPackage()
            Dim ws = paquete.Workbook.Worksheets.Add("Hoja1")
            For Each celda In hoja.Valores
                Dim destino = ws.Cells(celda.Key.Item1, celda.Key.Item2)
                destino.Value = celda.Value
                Dim formato As String = Nothing
                If hoja.Formatos.TryGetValue(celda.Key, formato) OrElse hoja.FormatoGeneral IsNot Nothing Then
                    destino.Style.Numberformat.Format = If(formato, hoja.FormatoGeneral)
                End If
            Next
            For Each celda In hoja.Negritas
                ws.Cells(celda.Item1, celda.Item2).Style.Font.Bold = True
            Next
            For Each rango In hoja.Combinadas
                ws.Cells(rango.Fila1, rango.Columna1, rango.Fila2, rango.Columna2).Merge = True
            Next
            If hoja.AjustarColumnas AndAlso ws.Dimension IsNot Nothing Then ws.Cells(ws.Dimension.Address).AutoFitColumns()
            paquete.SaveAs(New FileInfo(Filename))
        End Using
    End Sub
End Class

Public Class Worksheet
    Friend ReadOnly Valores As New Dictionary(Of Tuple(Of Integer, Integer), Object)
    Friend ReadOnly Negritas As New HashSet(Of Tuple(Of Integer, Integer))
    Friend ReadOnly Formatos As New Dictionary(Of Tuple(Of Integer, Integer), String)
    Friend ReadOnly Combinadas As New List(Of Range)
    Friend FormatoGeneral As String
    Friend AjustarColumnas As Boolean

    Public ReadOnly Property Cells As Range
        Get
            Return New Range(Me, 1, 1, Integer.MaxValue, Integer.MaxValue)
        End Get
    End Property

    Public ReadOnly Property Columns As Range
        Get
            Return Cells
        End Get
    End Property

    Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        Get
            Dim desde As Range = Cell1
            Dim hasta As Range = If(Cell2, Cell1)
            Return New Range(Me, desde.Fila1, desde.Columna1, hasta.Fila2, hasta.Columna2)
        End Get
    End Property
End Class

Public Class Range
    Friend ReadOnly Hoja As Worksheet
    Friend ReadOnly Fila1, Columna1, Fila2, Columna2 As Integer

    Friend Sub New(hoja As Worksheet, fila1 As Integer, columna1 As Integer, fila2 As Integer, columna2 As Integer)
        Me.Hoja = hoja
        Me.Fila1 = fila1
        Me.Columna1 = columna1
        Me.Fila2 = fila2
        Me.Columna2 = columna2
    End Sub

    Private ReadOnly Property EsHojaEntera As Boolean
        Get
            Return Fila2 = Integer.MaxValue
        End Get
    End Property

    Private Iterator Function Celdas() As IEnumerable(Of Tuple(Of Integer, Integer))
        For f = Fila1 To Fila2
            For c = Columna1 To Columna2
                Yield Tuple.Create(f, c)
            Next
        Next
    End Function

    ''' <summary>Reading gives the cell at (row, column) of this range; assigning sets its value.</summary>
    Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
        Get
            Return New Range(Hoja, Fila1 + RowIndex - 1, Columna1 + ColumnIndex - 1, Fila1 + RowIndex - 1, Columna1 + ColumnIndex - 1)
        End Get
        Set(value As Object)
            CType(Item(RowIndex, ColumnIndex), Range).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only here, unlike Excel's Range.Value, which can also be read.
    ''' </summary>
    Public WriteOnly Property Value As Object
        Set(value As Object)
            For Each celda In Celdas()
                If value Is Nothing Then Hoja.Valores.Remove(celda) Else Hoja.Valores(celda) = value
            Next
        End Set
    End Property

    Public WriteOnly Property NumberFormat As Object
        Set(value As Object)
            If EsHojaEntera Then
                Hoja.FormatoGeneral = value
            Else
                For Each celda In Celdas()
                    Hoja.Formatos(celda) = value
                Next
            End If
        End Set
    End Property

    Public ReadOnly Property Font As New Font(Me)

    Public Sub Merge()
        Hoja.Combinadas.Add(Me)
    End Sub

    Public Sub AutoFit()
        Hoja.AjustarColumnas = True
    End Sub

    Friend Sub MarcarNegrita(negrita As Boolean)
        For Each celda In Celdas()
            If negrita Then Hoja.Negritas.Add(celda) Else Hoja.Negritas.Remove(celda)
        Next
    End Sub
End Class

Public Class Font
    Private ReadOnly rango As Range

    Friend Sub New(rango As Range)
        Me.rango = rango
    End Sub

    Public WriteOnly Property Bold As Object
        Set(value As Object)
            rango.MarcarNegrita(CBool(value))
        End Set
    End Property
End Class
