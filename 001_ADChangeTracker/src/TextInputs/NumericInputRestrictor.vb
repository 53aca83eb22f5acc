Imports ADChangeTracker
Namespace Global.TextInputs
Interface NumericInputRestrictor

    ''' <summary>
    ''' Attaches the implementer's key filtering to its text box.
    ''' </summary>
    Sub RestrictNonNumberedInput()

End Interface
End Namespace
