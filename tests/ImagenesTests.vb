Imports System.Drawing.Imaging
Imports System.IO

Public Class ImagenesTests
    Private Shared Function Cuadro(ancho As Integer, alto As Integer, color As Color) As Bitmap
        Return FuncUtiles.DrawImageColor(color, ancho, alto)
    End Function

    <Fact>
    Public Sub ImagenesYBytesIdaYVueltaPorBase64()
        Dim rojo = Cuadro(4, 3, Color.Red)
        Assert.Equal(Color.Red.ToArgb(), rojo.GetPixel(3, 2).ToArgb())
        ' The round trip goes through PNG, which is lossless, so the red pixel must come back with
        ' exactly the same ARGB value. The size must also survive as 4×3.
        Dim deVuelta = CType(FuncUtiles.ImageFromBase64String(FuncUtiles.BitmapToBase64String(rojo, ImageFormat.Png)), Bitmap)
        Assert.Equal(New Size(4, 3), deVuelta.Size)
        Assert.Equal(Color.Red.ToArgb(), deVuelta.GetPixel(1, 1).ToArgb())
        ' The BMP path goes through ImageToBase64String rather than BitmapToBase64String. Only the
        ' size is checked here.
        Assert.Equal(New Size(4, 3), FuncUtiles.ImageFromBase64String(FuncUtiles.ImageToBase64String(rojo, ImageFormat.Bmp)).Size)

        Dim bytes As Byte() = {1, 2, 3, 250}
        ' Byte 250 lies above 127, so this round trip also covers values that do not fit in a
        ' signed byte.
        Assert.Equal(bytes, FuncUtiles.BytesFromBase64String(FuncUtiles.BytesToBase64String(bytes)))

        Dim png = FuncUtiles.Image2Bytes(rojo)
        Assert.Equal(New Size(4, 3), FuncUtiles.Bytes2Image(png).Size)
        Assert.Equal(New Size(4, 3), FuncUtiles.GetImageFromBytes(png).Size)
        ' The same PNG bytes feed all three readers. Bytes2Icon is only expected to return
        ' something non-null.
        Assert.NotNull(FuncUtiles.Bytes2Icon(png))
        Assert.Null(FuncUtiles.Image2Bytes(Nothing))
        Assert.Null(FuncUtiles.Bytes2Icon(Nothing))
        ' A string where bytes are expected, and an empty array, must both give Nothing instead of
        ' throwing.
        Assert.Null(FuncUtiles.GetImageFromBytes("no son bytes"))
        Assert.Null(FuncUtiles.GetImageFromBytes(New Byte() {}))
    End Sub

    <Fact>
    Public Sub ColoresMarcasDeAguaYUniones()
        ' getColor must parse the text that Color.ToString produces, both the named form and the
        ' A/R/G/B form. The next line adds an R/G/B-only form, which is expected to come back
        ' fully opaque.
        Assert.Equal(Color.Red.ToArgb(), FuncUtiles.getColor(Color.Red.ToString()).ToArgb())
        Assert.Equal(Color.FromArgb(255, 10, 20, 30), FuncUtiles.getColor(Color.FromArgb(255, 10, 20, 30).ToString()))
        Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), FuncUtiles.getColor("Color [R=10, G=20, B=30]").ToArgb())

        Dim fondo = Cuadro(10, 10, Color.White)
        Dim marca = Cuadro(4, 4, Color.Blue)
        marca.SetPixel(1, 1, Color.Black)
        ' The watermark goes in at offset (2, 2), so its black pixel at (1, 1) lands on (3, 3) of
        ' the white background. Its blue pixel at (0, 0) is expected to leave (2, 2) white, so
        ' blue is not copied.
        FuncUtiles.DrawWatermark(marca, fondo, 2, 2)
        Assert.Equal(Color.White.ToArgb(), fondo.GetPixel(2, 2).ToArgb())
        Assert.Equal(Color.Black.ToArgb(), fondo.GetPixel(3, 3).ToArgb())

        Dim primera = Cuadro(100, 20, Color.Red), segunda = Cuadro(50, 40, Color.Green)
        primera.SetResolution(96, 96)
        segunda.SetResolution(72, 72)
        ' Worked numbers: 100 + a 10-pixel gap + 50 gives a width of 170, and the height is the
        ' taller 40. The green image starts at x = 110, so (110, 30) lies inside it. Because 170
        ' is expected despite the 96 and 72 DPI settings, pixel sizes are what count, not
        ' DPI-scaled ones.
        Dim unida = FuncUtiles.UnirImagenes(New List(Of Image) From {primera, segunda}, 10)
        Assert.Equal(New Size(170, 40), unida.Size)
        Assert.Equal(Color.Green.ToArgb(), unida.GetPixel(110, 30).ToArgb())
        ' An empty list still yields a 1×1 image rather than Nothing.
        Assert.Equal(New Size(1, 1), FuncUtiles.UnirImagenes(New List(Of Image)).Size)
        Assert.Equal("Rojo", FuncUtiles.EvaluatePropertyValue(New With {.Nombre = "Rojo"}, "Nombre"))
    End Sub

    <Fact>
    Public Sub CapturaDePantallaYLimpiezaDeFotos()
        Dim captura = FuncUtiles.CaptureScreen()
        ' The capture must match the primary screen's bounds, so this test needs a display.
        Assert.Equal(Screen.PrimaryScreen.Bounds.Size, captura.Size)
        ' When the host has no entry assembly, the folder of the assembly holding FuncUtiles is
        ' used instead. The test then expects ClearPic to delete this file from that folder.
        Dim carpetaDelPrograma = Path.GetDirectoryName(If(Reflection.Assembly.GetEntryAssembly(), GetType(FuncUtiles).Assembly).Location)
        Dim foto = Path.Combine(carpetaDelPrograma, "prueba_pic_1.jpg")
        File.WriteAllBytes(foto, {1})
        FuncUtiles.ClearPic()
        Assert.False(File.Exists(foto))
    End Sub

    <Fact>
    Public Sub ElegirUnaImagenYEscalarla()
        Dim archivo = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        Cuadro(800, 600, Color.Red).Save(archivo, ImageFormat.Png)
        Dim elegido As String = ""
        Dim chica As Image = Nothing, apaisada As Image = Nothing, ninguna As Image = Nothing
        ' Each Responder line sits just before the call whose dialog it answers. Reordering them
        ' would hand an answer to the wrong dialog.
        EnPantalla(Sub()
                       Responder(Elegir(archivo))
                       ' The 800×600 source is expected back as 200×150, which keeps its 4:3
                       ' ratio. The chosen path returns through the third argument, and the
                       ' unscaled image through Tag.
                       chica = FuncUtiles.NewImage(0, 200, elegido)
                       Responder(Elegir(archivo))
                       ' With no arguments, the expected size is 320×240, again 4:3 of the source.
                       apaisada = FuncUtiles.NewImage()
                       Responder(Pulsar("Cancel"))
                       ninguna = FuncUtiles.getImage()
                   End Sub)
        Assert.Equal(archivo, elegido)
        Assert.Equal(New Size(200, 150), chica.Size)
        Assert.Equal(New Size(800, 600), CType(chica.Tag, Image).Size)
        Assert.Equal(New Size(320, 240), apaisada.Size)
        Assert.Null(ninguna)
    End Sub
End Class
