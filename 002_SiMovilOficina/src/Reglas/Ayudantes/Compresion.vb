Imports System.IO
Imports System.IO.Compression
Imports System.Text

Namespace Reglas.Ayudantes
''' <summary>
''' Turns data into gzip-compressed UTF-8 bytes and back.
''' </summary>
Public Module Compresion

    'https://blogs.msdn.microsoft.com/davdev/2013/02/03/how-to-compress-a-byte-array-or-string-using-the-net-framework/

#Region "COMPRIMIR"

    ''' <summary>
    ''' Serializes the sequence to JSON and compresses that text. MaxJsonLength is raised to the
    ''' Int32 maximum so that large lists are not rejected by the serializer's default length limit.
    ''' </summary>
    Friend Function Comprimir(lista As IEnumerable) As Byte()
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        js.MaxJsonLength = Int32.MaxValue ' 2147483647
        Dim jsonString As String = js.Serialize(lista)
        Return Comprimir(jsonString)
    End Function

    Friend Function Comprimir(valores As String) As Byte()
        Using memory = New MemoryStream()

            Using gZipStream = New GZipStream(memory, CompressionMode.Compress)

                Using ms = New MemoryStream(Encoding.UTF8.GetBytes(valores))
                    ms.CopyTo(gZipStream)
                End Using
            End Using

            ' ToArray runs only after the GZipStream is disposed, because disposing it writes the
            ' last compressed block and the gzip trailer; reading earlier would give truncated
            ' data.
            Return memory.ToArray()
        End Using
    End Function
#End Region

#Region "DESCOMPRIMIR"
    ''' <summary>
    ''' Reverses Comprimir(String). The input must be gzip data holding UTF-8 text, otherwise
    ''' GZipStream throws while decompressing.
    ''' </summary>
    Friend Function DesComprimir(valores As Byte()) As String
        Using memory = New MemoryStream(valores)

            Using gzipStream = New GZipStream(memory, CompressionMode.Decompress)

                Using ms = New MemoryStream()
                    gzipStream.CopyTo(ms)
                    Return Encoding.UTF8.GetString(ms.ToArray())
                End Using
            End Using
        End Using
    End Function
#End Region

End Module
End Namespace
