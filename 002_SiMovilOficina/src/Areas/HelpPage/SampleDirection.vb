Namespace Areas.HelpPage
    ''' <summary>
    ''' Tells whether a sample belongs to the request or to the response.
    ''' </summary>
    Public Enum SampleDirection
        ''' <summary>
        ''' Explicit values keep Request as the enum's default (zero) value.
        ''' </summary>
        Request = 0
        Response = 1
    End Enum
End Namespace
