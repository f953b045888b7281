''' <summary>
''' Holds two project-wide integers: a language id and a user level.
''' </summary>
Friend Module SistemaAircalc
    Public idLanguage As Integer
    Public userLevel As Integer
End Module
