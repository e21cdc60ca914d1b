Imports System.Globalization
Imports System.Runtime.CompilerServices

Public Module Extensiones

    ''' <summary>
    ''' The value, or defecto when there is none.
    ''' </summary>
    <Extension>
    Public Function IfNull(Of T As Structure)(valor As Nullable(Of T), Optional defecto As T = Nothing) As T
        Return If(valor.HasValue, valor.Value, defecto)
    End Function

    ''' <summary>
    ''' The date as yyyy-MM-dd HH:mm:ss; Nothing when there is none.
    ''' </summary>
    <Extension>
    Public Function ToStringFormatoPropio(valor As Date?) As String
        Return If(valor.HasValue, valor.Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), Nothing)
    End Function

    ''' <summary>
    ''' The member of T named by valor, case ignored; defecto when none is.
    ''' </summary>
    <Extension>
    Public Function StringToEnum(Of T As Structure)(valor As String, defecto As T) As T
        Dim resultado As T = Nothing
        Return If([Enum].TryParse(valor, True, resultado), resultado, defecto)
    End Function

    ''' <summary>
    ''' Splits the list into consecutive pages of at most tamanio items.
    ''' </summary>
    <Extension>
    Public Function Paginar(Of T)(lista As IEnumerable(Of T), tamanio As Integer) As IEnumerable(Of IEnumerable(Of T))
        Return lista.Select(Function(item, indice) New With {item, .Pagina = indice \ tamanio}).GroupBy(Function(x) x.Pagina, Function(x) x.item).ToList()
    End Function

End Module
