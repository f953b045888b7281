''' <summary>
''' Chooses whether the timing functions return rounded thousandths or whole minutes.
''' </summary>
Public Enum TempoIn
    Millesimi = 0
    Minuti = 1
End Enum
