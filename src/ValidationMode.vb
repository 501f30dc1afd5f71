''' <summary>
''' Names the two kinds of run, Validate and Submit, as 0 and 1.
''' </summary>
Public Enum ValidationMode
    Validate
    Submit
End Enum
