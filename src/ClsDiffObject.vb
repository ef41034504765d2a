Option Compare Text
Imports System.Reflection

''' <summary>
''' Cargar diferencias de objetos de un mismo Tipo
''' </summary>
''' <remarks></remarks>
Public Class ClsDiffObject
    ''' <summary>
    ''' Objeto Original
    ''' </summary>
    ''' <remarks></remarks>
    Private Property ObjetoOriginal As Object
    ''' <summary>
    ''' Objeto a Comparar
    ''' </summary>
    ''' <remarks></remarks>
    Private Property ObjetoComparar As Object
    ''' <summary>
    ''' String con referencia as la propiedad proveniente de {str nombre_de_la_propiedad} y el valor dentro del objeto {str valor_actual}
    ''' </summary>
    ''' <remarks></remarks>
    Private Property _logDetalle As String
    Public ReadOnly Property vDiferenciasEnLinea As String                      'Diferencias en linea para informaciones visuales, debug, etc.
        Get
            Dim ret As String = ""
            For Each diff As String In lstDiferencias
                ' Every entry is followed by a space, so a non-empty result ends with one. An
                ' empty list gives "".
                ret &= diff & " "
            Next
            Return ret
        End Get
    End Property

    Public ReadOnly Property vDiferenciasBaseLinea As String                    'Diferencias en linea para sentencias que se ejecutaran en base, esto elimina el id
        Get
            Dim ret As String = ""
            For Each diff As String In lstDiferencias
                ' An entry is left out only when one of its underscore-separated pieces equals
                ' "id" exactly. Enumerable.Contains compares case-sensitively, so Option Compare
                ' Text does not apply.
                If Not diff.Split("_").Contains("id") Then
                    ret &= diff & " "
                End If
            Next
            Return ret
        End Get
    End Property

    Public ReadOnly Property lstDiferencias As List(Of String)
        Get
            ' Only the two-object constructor fills this list. With the other constructors it
            ' stays Nothing.
            Return _lstDiferencias
        End Get
    End Property

    Public ReadOnly Property logDetalle As String
        Get
            ' Stays Nothing when no line was written. That happens when there is no property list,
            ' when no titles are given, or when soloDiferencia finds no changes.
            Return _logDetalle
        End Get
    End Property

    Private Property lstPropiedades As List(Of String)
    Private Property lstTitulosProp As List(Of String)
    Private Property lstTitulos As List(Of String)
    Private Property soloDiferencia As Boolean
    Private Property tieneEncabezado As Boolean
    Private Property separador As String
    Public Property dTable As DataTable
#Region "Constructor que obtiene diferencias de 2 variables de tipo Objects"
    Public Sub New(objOriginal As Object, objComparar As Object)
        Me.ObjetoOriginal = objOriginal

        Me.ObjetoComparar = objComparar
        ' Differences are computed once, here in the constructor. Later changes to either object
        ' are not reflected.
        ProcDif()
    End Sub
    Private Property _lstDiferencias As List(Of String)
#End Region
#Region "Constructor que crear log de diferencias de objetos basandose en una lista de titulos determinado si solo se cargaron las propiedades a presentar"
    ''' <summary>
    ''' Constructor que crear log de diferencias de objetos basandose en una lista de titulos determinado si solo se cargaron las propiedades a presentar
    ''' </summary>
    ''' <param name="lstPropiedades">Listado de Nombre de propiedades, deben existir en el objeto, el orden debe coindidir con el de Titulos</param>
    ''' <param name="lstTitulos">Listado de titulos, deben corresponder con las propiedades agregadas en lstPropiedades</param>
    ''' <param name="objComparar">Objeto a anilsar</param>
    ''' <param name="objOriginal">Objeto Original en caso de modificacion, en caso de ser un objeto nuevo no ingresar este parametro</param>
    ''' <param name="soloDiferencias">Antes de adicionar al string de LOG verifica si hay diferencias</param>
    ''' <param name="separador">Agrego esto para que agarre "|" como separador, pero si se usa otro para otro producto esta configurable</param>
    ''' <param name="tieneEncabezado">Si tiene encabezado no toma el valor de propiedad anterior, porque por la construccion del DataTable sobreescribe el primer registro</param> 
    ''' <remarks></remarks>
    Public Sub New(lstPropiedades As List(Of String), lstTitulos As List(Of String), objComparar As Object,
                   Optional objOriginal As Object = Nothing, Optional soloDiferencias As Boolean = True,
                   Optional separador As String = "| ", Optional tieneEncabezado As Boolean = False)
        Me.lstPropiedades = lstPropiedades
        Me.lstTitulos = lstTitulos
        Me.ObjetoOriginal = objOriginal
        Me.ObjetoComparar = objComparar
        Me.soloDiferencia = soloDiferencias
        Me.lstTitulosProp = Nothing 'Para desplegar diferencias de objetos basados en titulos, Ej: Propiedad productos de cliente que despliego como encabezado "Codigo - Descripcion - Cantidad, etc." en lugar de las propiedades del producto
        Me.tieneEncabezado = tieneEncabezado
        Me.separador = separador
        ' The audit line is built once, in the constructor.
        stringLog()
    End Sub
#End Region
#Region "Constructor que crear log de diferencias de objetos basandose en una lista de titulos de propiedades determinado si solo se cargaron las propiedades a presentar"
    ''' <summary>
    ''' Constructor que crear log de diferencias de objetos basandose en una lista de titulos de propiedades determinado si solo se cargaron las propiedades a presentar
    ''' </summary>
    ''' <param name="lstPropiedades">Listado de Nombre de propiedades, deben existir en el objeto, el orden debe coindidir con el de Titulos</param>
    ''' <param name="objComparar">Objeto a Anilzar, si usaremos Titulos de Propiedades el objeto debe ser el Objeto Original</param>
    ''' <param name="lstTitulosProp">Listado de Proiedades para que el log dedesglose el contenido del valor</param>
    ''' <param name="objOriginal">Si ya no hay</param>
    ''' <param name="soloDiferencias"></param>
    ''' <param name="tieneEncabezado">Si tiene encabezado no toma el valor de propiedad anterior, porque por la construccion del DataTable sobreescribe el primer registro</param> 
    ''' <remarks></remarks>
    Public Sub New(lstPropiedades As List(Of String), objComparar As Object, lstTitulosProp As List(Of String),
                   Optional objOriginal As Object = Nothing, Optional soloDiferencias As Boolean = True, Optional tieneEncabezado As Boolean = False,
                   Optional separador As String = "| ")
        Me.lstPropiedades = lstPropiedades
        Me.lstTitulos = Nothing
        Me.ObjetoOriginal = objOriginal
        Me.ObjetoComparar = objComparar
        Me.soloDiferencia = soloDiferencias
        Me.lstTitulosProp = lstTitulosProp
        Me.tieneEncabezado = tieneEncabezado
        Me.separador = separador

        stringLog()
    End Sub
#End Region
#Region "Procesar Diferencias"
    ''' <summary>
    ''' Verificar solo propiedades de objeto String
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ProcDif()
        _lstDiferencias = New List(Of String)
        ' Both objects must be non-null. Objects of different runtime types produce an empty list,
        ' not an error.
        If ObjetoOriginal.GetType() = ObjetoComparar.GetType Then
            ' Only non-indexed properties of type String, Date, Int32, UInt32 or Decimal are
            ' compared. Properties of any other type, such as Boolean, Long or nullable types, are
            ' never listed even when they change.
            For Each prop As PropertyInfo In ObjetoOriginal.GetType().GetProperties().Where(Function(pt) (pt.PropertyType = GetType(String) Or pt.PropertyType = GetType(Date) Or pt.PropertyType = GetType(Int32) Or pt.PropertyType = GetType(UInt32) Or pt.PropertyType = GetType(Decimal)) And pt.GetIndexParameters.Count() = 0).ToList
                Dim oVal As Object = prop.GetValue(ObjetoOriginal, Nothing)     'Valor original
                Dim cVal As Object = prop.GetValue(ObjetoComparar, Nothing)    'Valor de Objeto a comparar
                ' Option Compare Text makes both tests case-insensitive. A property named "ID" or
                ' "Id" is skipped too, and a string that changed only in letter case is not
                ' recorded.
                If prop.Name <> "id" And oVal <> cVal Then    'Safo ID de modificación
                    ' Each entry is the property name, then the old and new values, e.g. "Nombre
                    ' Ana -> Eva".
                    _lstDiferencias.Add(prop.Name & " " & oVal & " -> " & cVal)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Cargar Diferencias basando el resultado en el orden de lstPropiedades
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub stringLog()
        Dim lstLog As New List(Of String)
        Dim lstLogModificacion As New List(Of String)
        ' Without a property list nothing is logged. Without an original the record is treated as
        ' new, and only current values are listed.
        If lstPropiedades Is Nothing Then
            Exit Sub
        ElseIf ObjetoOriginal Is Nothing Then    'DNEW
            logObjetoNuevo(lstLog)
            Exit Sub
        End If

        LogObjetoModificacion(lstLog, lstLogModificacion)
    End Sub

    ''' <summary>
    ''' Objeto Nuevo
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub logObjetoNuevo(ByRef lstLog As List(Of String))
        For Each prop As String In lstPropiedades
            ' Names not found on the type are skipped. That shortens lstLog and shifts its indexes
            ' against the titles, so every name must exist and keep the same order as the titles.
            If ObjetoComparar.GetType.GetProperty(prop) IsNot Nothing Then
                ' The value is converted to String as it is added, because the list holds strings.
                ' Nothing becomes "", so it is shown as blank.
                lstLog.Add(ObjetoComparar.GetType.GetProperty(prop).GetValue(ObjetoComparar, Nothing) & "")
            End If
        Next

        If lstTitulosProp Is Nothing Then
            If lstTitulos Is Nothing Then
                Exit Sub
            End If
            For i As Integer = 0 To lstTitulos.Count - 1
                ' With the default separator this yields e.g. "Nombre: Ana | ". A blank or
                ' whitespace-only value is shown as "Sin Especificar".
                _logDetalle &= String.Format("{0}: {1} {2}", lstTitulos(i).TrimEnd, IIf(lstLog(i).TrimEnd = "", "Sin Especificar", lstLog(i).TrimEnd), separador)
            Next
        Else
            For i As Integer = 0 To lstTitulosProp.Count - 1
                ' The caption is the value of the property named in lstTitulosProp, read from
                ' ObjetoComparar, with spaces turned into underscores. A value of "Cable rojo"
                ' gives "Cable_rojo: 5 | ".
                _logDetalle &= String.Format("{0}: {1} {2}", Replace(ObjetoComparar.GetType.GetProperty(lstTitulosProp(i).TrimEnd).GetValue(ObjetoComparar, Nothing), " ", "_"),
                             IIf(lstLog(i).TrimEnd = "", "Sin Especificar", lstLog(i).TrimEnd), separador)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Obtener string con los valores de las difrentes propiedades en el orden espcificado
    ''' </summary>
    ''' <param name="lstLog"></param>
    ''' <param name="lstLogModificacion"></param>
    ''' <remarks></remarks>
    Private Sub LogObjetoModificacion(ByRef lstLog As List(Of String), ByRef lstLogModificacion As List(Of String))
        'Valores Actuales:
        For Each prop As String In lstPropiedades
            If ObjetoComparar.GetType.GetProperty(prop) IsNot Nothing Then
                lstLog.Add(ObjetoComparar.GetType.GetProperty(prop).GetValue(ObjetoComparar, Nothing))
            End If
        Next

        'Valores Anteriores
        For Each prop As String In lstPropiedades
            ' Previous values are read from ObjetoOriginal with the same names. Both lists must
            ' line up index by index with the titles.
            ' A previous value of Nothing is kept as "".
            If ObjetoOriginal.GetType.GetProperty(prop) IsNot Nothing Then
                lstLogModificacion.Add(ObjetoOriginal.GetType.GetProperty(prop).GetValue(ObjetoOriginal, Nothing) & "")
            End If
        Next

        If lstTitulosProp Is Nothing Then
            If lstTitulos Is Nothing Then
                Exit Sub
            End If
            For i As Integer = 0 To lstTitulos.Count - 1
                ' Positions whose current value is Nothing add no text.
                If lstLog(i) IsNot Nothing Then
                    If soloDiferencia Then
                        ' Only changed values are logged, e.g. "Nombre: Ana -> Eva | ". Under
                        ' Option Compare Text a case-only change counts as equal.
                        If lstLog(i) <> lstLogModificacion(i) Then
                            _logDetalle &= String.Format("{0}: {1} -> {2} {3}", lstTitulos(i).TrimEnd, lstLogModificacion(i).TrimEnd, lstLog(i).TrimEnd, separador)
                        End If
                    Else
                        ' When the old value is blank the arrow is dropped. A blank old value and
                        ' a current "Ana" give "Nombre:  Ana | ".
                        _logDetalle &= String.Format("{0}: {1}{2} {3} {4}", lstTitulos(i).TrimEnd, lstLogModificacion(i).TrimEnd,
                                                     IIf(String.IsNullOrWhiteSpace(lstLogModificacion(i).TrimEnd), "", " ->"),
                                                     IIf(String.IsNullOrWhiteSpace(lstLog(i).TrimEnd), "Sin Especificar", lstLog(i).TrimEnd), separador)
                    End If
                End If
            Next
        Else
            If lstTitulosProp Is Nothing Then Exit Sub
            For i As Integer = 0 To lstTitulosProp.Count - 1
                If lstLog(i) IsNot Nothing Then
                    If soloDiferencia Then
                        If lstLog(i) <> lstLogModificacion(i) Then
                            _logDetalle &= String.Format("{0}: {1} -> {2} {3}",
                                                         Replace(ObjetoComparar.GetType.GetProperty(lstTitulosProp(i).TrimEnd).GetValue(ObjetoComparar, Nothing), " ", "_"),
                                                         lstLogModificacion(i).TrimEnd, lstLog(i).TrimEnd, separador)
                        End If
                    Else
                        ' With a header, the first position prints only its previous value with no
                        ' arrow. Every later position prints old -> new.
                        If tieneEncabezado Then 'Al tener encabezado de Titulos, el DataTable reescribe todo el primer resultados, por lo que lstLogModificacion siempre es "" en el primer registro.
                            If i > 0 Then
                                _logDetalle &= String.Format("{0}: {1} -> {2} {3}",
                                                            Replace(ObjetoComparar.GetType.GetProperty(lstTitulosProp(i).TrimEnd).GetValue(ObjetoComparar, Nothing), " ", "_"),
                                                            lstLogModificacion(i).TrimEnd, lstLog(i).TrimEnd, separador)
                            Else
                                _logDetalle &= String.Format("{0}: {1} {2}",
                                                            Replace(ObjetoComparar.GetType.GetProperty(lstTitulosProp(i).TrimEnd).GetValue(ObjetoComparar, Nothing), " ", "_"),
                                                           lstLogModificacion(i).TrimEnd, separador)
                            End If
                        Else
                            _logDetalle &= String.Format("{0}: {1} -> {2} {3}",
                                                        Replace(ObjetoComparar.GetType.GetProperty(lstTitulosProp(i).TrimEnd).GetValue(ObjetoComparar, Nothing), " ", "_"),
                                                        lstLogModificacion(i).TrimEnd, lstLog(i).TrimEnd, separador)
                        End If

                    End If
                End If
            Next
        End If
    End Sub
#End Region
End Class
