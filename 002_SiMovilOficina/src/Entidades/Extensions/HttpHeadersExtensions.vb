Imports System.Net.Http.Headers
Imports System.Runtime.CompilerServices

Namespace Entidades.Extensions
    Public Module HttpHeadersExtensions
        ''' <summary>
        ''' Convierte los encabezados ToString para mostrar en el log y detectar tipo de dato
        ''' </summary>
        ''' <param name="headers"></param>
        ''' <returns></returns>
        <Extension>
        Public Function ToStringForLog(headers As HttpHeaders) As String
            Return String.Join(Environment.NewLine,
                               headers.ToList.ConvertAll(Function(x) String.Format("{0}{1}: {2}", vbTab, x.Key, String.Join(", ", x.Value))))
        End Function
    End Module
End Namespace
