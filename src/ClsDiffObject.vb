Option Compare Text

''' <summary>
''' Two modes. The two-object constructor fills lstDiferencias through reflection. The list
''' constructors build logDetalle text instead and leave lstDiferencias as Nothing, so the
''' vDiferencias properties only apply to the first mode.
''' </summary>
Public Class ClsDiffObject

    Private Property _lstDiferencias As List(Of String)
    Private Property ObjetoOriginal As Object
    Private Property ObjetoComparar As Object
    Private Property _logDetalle As String
    Private Property lstPropiedades As List(Of String)
    Private Property lstTitulosProp As List(Of String)
    Private Property lstTitulos As List(Of String)
    Private Property soloDiferencia As Boolean
    Private Property tieneEncabezado As Boolean
    Private Property separador As String
    Property dTable As DataTable

    ReadOnly Property vDiferenciasEnLinea() As String
        Get
            Dim ret As String = ""
            For Each Dif As String In lstDiferencias
                ret &= Dif & " "
            Next
            Return ret
        End Get

    End Property

    ReadOnly Property vDiferenciasBaseLinea() As String
        Get
            Dim ret As String = ""
            For Each Dif As String In lstDiferencias
                ' Entries are skipped only when a segment split on "_" is exactly "id". "a_id_b 1
                ' -> 2" is dropped, but "a_id 1 -> 2" is kept, because its last segment also
                ' carries the values.
                If Not Dif.Split("_"c).Contains("id") Then
                    ret &= Dif & " "
                End If

            Next

            Return ret
        End Get
    End Property

    Public ReadOnly Property lstDiferencias As List(Of String)
        Get
            Return _lstDiferencias
        End Get
    End Property

    Public ReadOnly Property logDetalle() As String
        Get
            Return _logDetalle
        End Get

    End Property

    Sub New(objOriginal As Object, objComparar As Object)
        ObjetoOriginal = objOriginal
        ObjetoComparar = objComparar
        ProcDif()
    End Sub

    Sub New(lstPropiedades As List(Of String), lstTitulos As List(Of String), objComparar As Object, Optional objOriginal As Object = Nothing, Optional soloDiferencias As Boolean = True, Optional separador As String = "| ", Optional tieneEncabezado As Boolean = False)
        Me.lstPropiedades = lstPropiedades
        Me.lstTitulos = lstTitulos
        ObjetoOriginal = objOriginal
        ObjetoComparar = objComparar
        soloDiferencia = soloDiferencias
        lstTitulosProp = Nothing
        Me.tieneEncabezado = tieneEncabezado
        Me.separador = separador
        stringLog()
    End Sub

    Sub New(lstPropiedades As List(Of String), objComparar As Object, lstTitulosProp As List(Of String), Optional objOriginal As Object = Nothing, Optional soloDiferencias As Boolean = True, Optional tieneEncabezado As Boolean = False, Optional separador As String = "| ")
        Me.lstPropiedades = lstPropiedades
        Me.lstTitulos = Nothing
        ObjetoOriginal = objOriginal
        ObjetoComparar = objComparar
        soloDiferencia = soloDiferencias
        Me.lstTitulosProp = lstTitulosProp
        Me.tieneEncabezado = tieneEncabezado
        Me.separador = separador
        stringLog()
    End Sub

    Private Sub ProcDif()
        _lstDiferencias = New List(Of String)
        ' Both objects must be non-null. Objects of different runtime types produce an empty list
        ' rather than an error.
        If ObjetoOriginal.GetType = ObjetoComparar.GetType Then
            ' Only String, Date, Integer, UInt32 and Decimal properties without index parameters
            ' are compared. Boolean, Long, nullable and object properties are never reported.
            For Each pt As System.Reflection.PropertyInfo In ObjetoOriginal.GetType.GetProperties.Where(Function(p) (p.PropertyType Is GetType(String) Or p.PropertyType Is GetType(Date) Or p.PropertyType Is GetType(Integer) Or p.PropertyType Is GetType(UInt32) Or p.PropertyType Is GetType(Decimal)) And p.GetIndexParameters().Count = 0).ToList
                Dim valorOriginal As Object = pt.GetValue(ObjetoOriginal, Nothing), valorNuevo As Object = pt.GetValue(ObjetoComparar, Nothing)
                ' Option Compare Text makes the name test and the late-bound value test
                ' case-insensitive. "ID" is excluded too, and "abc" versus "ABC" counts as
                ' unchanged.
                If pt.Name <> "id" And valorOriginal <> valorNuevo Then
                    ' For example, "Precio 10 -> 12".
                    _lstDiferencias.Add(pt.Name & " " & valorOriginal & " -> " & valorNuevo)
                End If
            Next
        End If
    End Sub

    Private Sub stringLog()
        Dim lstLog As New List(Of String)
        Dim lstLogModificacion As New List(Of String)
        ' Without a property list, logDetalle stays Nothing.
        If lstPropiedades Is Nothing Then Return
        ' With no original object, the record is treated as new and every listed value is logged
        ' instead of a comparison.
        If ObjetoOriginal Is Nothing Then logObjetoNuevo(lstLog) : Exit Sub
        LogObjetoModificacion(lstLog, lstLogModificacion)

    End Sub

    ''' <summary>
    ''' Titles pair with values by position, so every listed property must exist on the object and
    ''' the title list must not be longer than the values.
    ''' </summary>
    Private Sub logObjetoNuevo(ByRef lstLog As List(Of String))
        For Each propiedad As String In lstPropiedades
            If ObjetoComparar.GetType.GetProperty(propiedad) IsNot Nothing Then
                Dim valor As String = ObjetoComparar.GetType.GetProperty(propiedad).GetValue(ObjetoComparar, Nothing)
                lstLog.Add(valor)
            End If
        Next
        ' Here each label is read from the object's own property named in lstTitulosProp, with
        ' spaces turned into underscores. A label value "Fecha Alta" gives "Fecha_Alta".
        If lstTitulosProp Is Nothing Then
            If lstTitulos Is Nothing Then Exit Sub

            For i = 0 To lstTitulos.Count - 1
                ' With the default separator this gives "Nombre: Ana | ". A blank value prints
                ' "Sin Especificar".
                _logDetalle &= String.Format("{0}: {1} {2}",
                   lstTitulos(i).TrimEnd,
                   IIf(lstLog(i).TrimEnd = "", "Sin Especificar", lstLog(i).TrimEnd),
                   separador)
            Next
        Else
            For i = 0 To lstTitulosProp.Count - 1
                _logDetalle &= String.Format("{0}: {1} {2}",
                    Replace(ObjetoComparar.GetType.GetProperty(lstTitulosProp(i).TrimEnd).GetValue(ObjetoComparar, Nothing), " ", "_"),
                    IIf(lstLog(i).TrimEnd = "", "Sin Especificar", lstLog(i).TrimEnd),
                    separador)
            Next
        End If

    End Sub

    Private Sub LogObjetoModificacion(ByRef lstLog As List(Of String), ByRef lstLogModificacion As List(Of String))
        For Each propiedad As String In lstPropiedades
            If ObjetoComparar.GetType.GetProperty(propiedad) IsNot Nothing Then
                Dim valor As String = ObjetoComparar.GetType.GetProperty(propiedad).GetValue(ObjetoComparar, Nothing)
                lstLog.Add(valor)
            End If

        Next

        ' Old values are read in the same property order, so index i compares the same field in
        ' both lists.
        For Each propiedad As String In lstPropiedades
            If ObjetoOriginal.GetType.GetProperty(propiedad) IsNot Nothing Then
                Dim valor As String = ObjetoOriginal.GetType.GetProperty(propiedad).GetValue(ObjetoOriginal, Nothing)

                lstLogModificacion.Add(valor)
            End If
        Next
        If lstTitulosProp Is Nothing Then
            If lstTitulos Is Nothing Then Exit Sub
            For i = 0 To lstTitulos.Count - 1
                ' A field whose new value is Nothing is left out of the log entirely.
                If lstLog(i) Is Nothing Then
                Else
                    If soloDiferencia Then
                        ' The comparison follows Option Compare Text, so changes in letter case
                        ' alone are not logged. Output looks like "Estado: A -> B | ".
                        If lstLog(i) <> lstLogModificacion(i) Then _logDetalle &= String.Format("{0}: {1} -> {2} {3}",
                        lstTitulos(i).TrimEnd,
                        lstLogModificacion(i).TrimEnd,
                       lstLog(i).TrimEnd,
                       separador)
                    Else
                        ' When every field is logged, the arrow is dropped if the old value is
                        ' blank, and a blank new value prints "Sin Especificar".
                        _logDetalle &= String.Format("{0}: {1}{2} {3} {4}",
                        lstTitulos(i).TrimEnd,
                        lstLogModificacion(i).TrimEnd,
                        IIf(String.IsNullOrWhiteSpace(lstLogModificacion(i).TrimEnd), "", " ->"),
                       IIf(String.IsNullOrWhiteSpace(lstLog(i).TrimEnd), "Sin Especificar", lstLog(i).TrimEnd),
                       separador)
                    End If

                End If
            Next
        Else
            If lstTitulosProp Is Nothing Then Exit Sub
            For i = 0 To lstTitulosProp.Count - 1
                If lstLog(i) Is Nothing Then
                Else
                    If soloDiferencia Then
                        If lstLog(i) <> lstLogModificacion(i) Then _logDetalle &= String.Format("{0}: {1} -> {2} {3}",
                            Replace(ObjetoComparar.GetType.GetProperty(lstTitulosProp(i).TrimEnd).GetValue(ObjetoComparar, Nothing), " ", "_"),
                            lstLogModificacion(i).TrimEnd,
                            lstLog(i).TrimEnd,
                            separador)
                    Else
                        ' With a header, the first entry shows only its old value and no arrow.
                        If tieneEncabezado Then
                            If i > 0 Then
                                _logDetalle &= String.Format("{0}: {1} -> {2} {3}",
                                Replace(ObjetoComparar.GetType.GetProperty(lstTitulosProp(i).TrimEnd).GetValue(ObjetoComparar, Nothing), " ", "_"),
                                lstLogModificacion(i).TrimEnd,
                                lstLog(i).TrimEnd,
                                separador)
                            Else
                                _logDetalle &= String.Format("{0}: {1} {2}",
                                Replace(ObjetoComparar.GetType.GetProperty(lstTitulosProp(i).TrimEnd).GetValue(ObjetoComparar, Nothing), " ", "_"),
                                lstLogModificacion(i).TrimEnd,
                                separador)
                            End If
                        Else

                            _logDetalle &= String.Format("{0}: {1} -> {2} {3}",
                            Replace(ObjetoComparar.GetType.GetProperty(lstTitulosProp(i).TrimEnd).GetValue(ObjetoComparar, Nothing), " ", "_"),
                            lstLogModificacion(i).TrimEnd,
                            lstLog(i).TrimEnd,
                            separador)
                        End If
                    End If

                End If
            Next
        End If
    End Sub

End Class
