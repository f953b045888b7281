' Stand-in for the host's MControl library: the id lists (enumerations) that SELLENIX names,
' with only the members it uses. ListDat is a module, so its lists are also reached by their
' own names (AC_Eigenschaften_IDS) where MControl is imported. The numbers are the stand-in's:
' a host data file gives these ids in the same numbers (GD.DES.fmode, SCn.INP.drpid,
' RTn.OUT.revid, the OUT.ID2 column of the accessory lists).
Namespace MControl

    Public Module ListDat
        ''' <summary>Unit families, the value GD.DES.fmode; 4 is the family the commands treat apart.</summary>
        Public Enum FMode
            FABA_oiL_echt = 4
        End Enum

        ''' <summary>Accessory property ids, the OUT.ID2 field of an accessory list.</summary>
        Public Enum AC_Eigenschaften_IDS
            Mikrowellengerät = 501
            Mikr_in_Wand_integr = 502
            Schlauchlänge_inkl_75_mm = 575
            Schlauchlänge_inkl_100_mm = 600
            Schlauchlänge_inkl_125_mm = 625
            Schlauchlänge_inkl_150_mm = 650
            Schlauchlänge_inkl_200_mm = 700
        End Enum

        ''' <summary>Drain pan types, the value SCn.INP.drpid.</summary>
        Public Enum drpType
            KWS = 2
            RIS = 7
        End Enum
    End Module

    Public Class ClsEigenschaftssatz
        ''' <summary>Property sets of a room unit, the value RTn.OUT.revid.</summary>
        Public Enum Eigenschaftssatz_IDs
            Umluftgerät = 12
        End Enum
    End Class

    ''' <summary>Programs (views) that a room unit is added with.</summary>
    Public Enum GD_Programm_ID
        Rauminnenansicht_hell = 3
    End Enum
End Namespace
