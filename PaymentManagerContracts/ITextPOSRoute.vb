''' <summary>
''' Adds a wildcard string to a POS route for text routes.
''' </summary>
Public Interface ITextPOSRoute
    Inherits IPOSRoute

    Property [Wildcard]() As String

End Interface
