Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Extensions
    Public Module EnumExtensions
        ''' <summary>
        ''' The Description of an enum member, else its name.
        ''' </summary>
        <Extension>
        Public Function GetEnumString(valor As [Enum]) As String
            Dim descripcion = valor.GetType().GetField(valor.ToString())?.GetCustomAttribute(Of DescriptionAttribute)()
            Return If(descripcion Is Nothing, valor.ToString(), descripcion.Description)
        End Function
    End Module
End Namespace
