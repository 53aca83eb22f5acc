' Contract for objects that filter a text box to numeric input.
Imports ADChangeTracker
Namespace Global.TextInputs
Interface NumericInputRestrictor

    Sub RestrictNonNumberedInput()

    WriteOnly Property IsRestrictZero() As Boolean

End Interface
End Namespace
