''' <summary>
''' Declares no members and implements no interface, so instances carry no data.
''' </summary>
Public Class EntidadVacia

End Class
