''' <summary>
''' Holds the data for one part as settable properties with defaults, builds it either empty or from
''' a partial argument list, and can write it out as one delimited text record. The record writer
''' picks the text entry for the language in SistemaAircalc.idLanguage, while GetDescriptionITA
''' always reads entry 0.
''' </summary>
Public Class SinglePart
    Property idP As Integer = -1
    Property rifSE As String = String.Empty
    Property tipo As Integer = 1
    Property fab As Integer = -1
    Property codice As String = String.Empty
    ''' <summary>
    ''' Six text entries. StringPartAircalc indexes this array with SistemaAircalc.idLanguage and
    ''' GetDescriptionITA with 0, so both need an array long enough for the index they use.
    ''' </summary>
    Property pText As String() = {String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty}
    Property pInfo As String = String.Empty
    Property quantity As Double = 0
    Property Meh As String = String.Empty
    Property Vmin As String = String.Empty
    Property Vmax As String = String.Empty
    Property Vdef As String = String.Empty
    Property BRem As String = String.Empty
    Property P01 As Integer = 0
    Property P02 As Integer = 0
    Property P03 As Integer = 0
    Property P04 As Integer = 0
    Property P05 As Integer = 0
    Property P06 As Integer = 0
    Property P07 As Integer = 0
    Property P08 As Integer = 0
    Property P09 As Integer = 0
    Property P10 As Integer = 0
    Property P11 As Integer = 0
    Property P12 As Integer = 0
    Property P13 As Integer = 0
    Property P14 As Integer = 0
    Property Prs As Double = 1
    Property Fass As Integer = 0
    Property DTp As Integer = 0
    Property Gass As Integer = 0
    Property Dgrp As String = String.Empty
    Property LKey As String = String.Empty
    Property ValueMin As Double
    ''' <summary>
    ''' Starts at -1 while ValueMin starts at 0, so a fresh instance has ValueMax below ValueMin.
    ''' </summary>
    Property ValueMax As Double = -1
    Property ForceNm As Double = 0
    Property DamperMq As Double = 0
    Property kvs As Double = 0
    Property DN As String = String.Empty
    Property nWayValve As Integer = 0
    Property valveRaccordoFilettato As String = String.Empty
    Property valveRaccordoHighT As String = String.Empty
    Property valveRaccordoLowT As String = String.Empty
    Property valveServoComando As String = String.Empty
    Property cablaggio As String = String.Empty
    Property montaggio As String = String.Empty
    Property jsModulante As Integer = 0
    Property jsRitornoMolla As Integer
    Property jsOnOff As Integer
    Property pNotes As String = String.Empty
    Property groupType As Integer = 0
    Property volt As String = String.Empty
    Property mm2Cablaggio As Double = 0
    Property interruttoreAux As Integer = 0
    Property codiceInterruttoreAux As String = String.Empty
    Property elementoInCampo As Boolean = False
    ''' <summary>
    ''' Leaves every property at its initializer value.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Only P01 to P06 come from arguments. P07 to P14, Vmin, Vmax, Vdef, BRem and the valve,
    ''' wiring and voltage fields are set to the same values as their initializers. The caller's
    ''' _pText array is stored by reference, so later changes to that array show through this part.
    ''' </summary>
    Public Sub New(_idP As Integer, _riferimento As String, _tipo As Integer, _fab As Integer, _codice As String, _pText() As String, _pInfo As String, _quantity As Double, _meh As String, _p01 As Integer, _p02 As Integer, _p03 As Integer, _p04 As Integer, _p05 As Integer, _p06 As Integer, _Prs As Double, _fass As Integer, _DTp As Integer, _Gass As Integer, _Dgrp As String, _LKey As String)
        Me.idP = _idP
        Me.rifSE = _riferimento
        Me.tipo = _tipo
        Me.fab = _fab
        Me.codice = _codice
        Me.pText = _pText
        Me.pInfo = _pInfo
        Me.quantity = _quantity
        Me.Meh = _meh
        Me.Vmin = String.Empty
        Me.Vmax = String.Empty
        Me.Vdef = String.Empty
        Me.BRem = String.Empty
        Me.P01 = _p01
        Me.P02 = _p02
        Me.P03 = _p03
        Me.P04 = _p04
        Me.P05 = _p05
        Me.P06 = _p06
        Me.P07 = 0
        Me.P08 = 0
        Me.P09 = 0
        Me.P10 = 0
        Me.P11 = 0
        Me.P12 = 0
        Me.P13 = 0
        Me.P14 = 0
        Me.Prs = _Prs
        Me.Fass = _fass
        Me.DTp = _DTp
        Me.Gass = _Gass
        Me.Dgrp = _Dgrp
        Me.LKey = _LKey
        Me.ValueMax = -1
        Me.ValueMax = -1
        Me.ForceNm = 0
        Me.DamperMq = 0
        Me.kvs = 0
        Me.DN = String.Empty
        Me.nWayValve = 0
        Me.valveRaccordoFilettato = String.Empty
        Me.valveRaccordoHighT = String.Empty
        Me.valveRaccordoLowT = String.Empty
        Me.valveServoComando = String.Empty
        Me.cablaggio = String.Empty
        Me.montaggio = String.Empty
        Me.jsModulante = 0
        Me.jsOnOff = 0
        Me.jsRitornoMolla = 0
        Me.pNotes = String.Empty
        Me.groupType = 0
        Me.volt = String.Empty
        Me.mm2Cablaggio = 0
    End Sub


    ''' <summary>
    ''' Writes 33 fields separated by "|" and closes the record with "§", so several parts can be
    ''' joined into one string. Text fields are written unescaped, so they must not contain either
    ''' delimiter if a reader splits the record.
    ''' </summary>
    Public Function StringPartAircalc() As String

        Dim s As String = String.Empty
        ' Numbers are converted by the & operator using the current culture, so quantity 1.5 may
        ' come out as "1,5". A default instance starts "-1||1|-1||" (idP, empty rifSE, tipo, fab,
        ' empty codice) before the selected text entry.
        s = Me.idP & "|" & Me.rifSE & "|" & Me.tipo & "|" & Me.fab & "|" & Me.codice & "|" & Me.pText(SistemaAircalc.idLanguage) & "|" &
                        Me.pInfo & "|" & Me.quantity & "|" & Me.Meh & "|" & Me.Vmin & "|" & Me.Vmax & "|" & Me.Vdef & "|" & Me.BRem & "|" & Me.P01 & "|" &
                        Me.P02 & "|" & Me.P03 & "|" & Me.P04 & "|" & Me.P05 & "|" & Me.P06 & "|" &
                        Me.P07 & "|" & Me.P08 & "|" & Me.P09 & "|" & Me.P10 & "|" &
                        Me.P11 & "|" & Me.P12 & "|" & Me.P13 & "|" & Me.P14 & "|" &
                        Me.Prs & "|" & Me.Fass & "|" & Me.DTp & "|" & Me.Gass & "|" & Me.Dgrp & "|" & Me.LKey & "§"

        Return s
    End Function

    ''' <summary>
    ''' Ignores idLanguage and always returns entry 0 of pText.
    ''' </summary>
    Public Function GetDescriptionITA() As String
        Return Me.pText(0)

    End Function

End Class
