''' <summary>
''' Handler of the P_ (production) commands, which CMain routes here with the prefix stripped.
''' No production command is defined yet, so every P_ command is reported as not found.
''' </summary>
Public Class CProduction
    Friend Property MacroWrapper As airCalcMacroWrapper.CAclMkrHelper
End Class
