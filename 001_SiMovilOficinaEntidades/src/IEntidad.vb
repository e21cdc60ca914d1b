''' <summary>
''' Marks the classes that the rules load from a query's rows.
''' </summary>
Public Interface IEntidad

End Interface
