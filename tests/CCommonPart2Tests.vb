''' <summary>The CCOMMON commands of part 2 (component costs, SK_ part weights, panels, profiles, openings, MSR and QE checks), run through Execute on data/ccommon2.txt.</summary>
Public Class CCommonPart2Tests
    ' Material 1 (the section's) weighs 7.85 kg per m² and mm and costs 2.5 a kg; material 2 weighs 8.
    Private Const Kg1 As Double = 7.85, Pr1 As Double = 2.5, Kg2 As Double = 8

    Private Shared Function Host() As HostRun
        Return New HostRun("ccommon2.txt")
    End Function

    <Fact>
    Public Sub FanSectionCostWeightAndLabourTime()
        Dim h = Host()
        ' Radial fan size 400 in a 1000 x 800 section: a 0.996 x 0.188 sheet of 2 mm twice, the
        ' 0.996 x 0.796 inlet panel of 1.5 mm.
        Dim dKg As Double = 0.996 * 0.188 * Kg1 * 2 * 2 + 0.996 * 0.796 * Kg1 * 1.5
        Assert.Equal(Math.Round(dKg * Pr1, 2), CDbl(h.Run("FA_Vent_PF", "PREZZO")), 6)
        Assert.Equal(Math.Round(dKg, 2), CDbl(h.Run("FA_Vent_PF", "PESO")), 6)
        Assert.Equal(42.0, CDbl(h.Run("FA_Vent_PF", "TIMEA")))
        Assert.Equal("/OK", h.LastArg.Command)
        ' The radial box: long edges 1496 x 124 and short 908 x 85 of 2.5 mm, two each, the motor
        ' frame 560 x 460 of 2.5 mm, the flange 1000 x 800 less 500 x 500 of 1.4 mm.
        Dim dKgR As Double = (1.496 * 0.124 * 2 + 0.908 * 0.085 * 2 + 0.56 * 0.46) * Kg1 * 2.5 + (0.8 - 0.25) * Kg1 * 1.4
        Assert.Equal(Math.Round(dKgR * Pr1, 2), CDbl(h.Run("FA_Vent_Radiale", "PREZZO")), 6)
        ' Motor frame type 0: brackets 500 and 400 x 174 of 3 mm, a tube (500 + 52) x 131 of 1 mm three times.
        h.Host.Values("CO.CAD.hmottyp") = 0.0
        Dim dKg0 As Double = (1.496 * 0.124 * 2 + 0.908 * 0.085 * 2) * Kg1 * 2.5 + (0.5 + 0.4) * 0.174 * Kg1 * 3 +
                             0.552 * 0.131 * 3 * Kg1 + (0.8 - 0.25) * Kg1 * 1.4
        Assert.Equal(Math.Round(dKg0 * Pr1, 2), CDbl(h.Run("FA_Vent_Radiale", "PREZZO")), 6)
        h.Host.Values("CO.INP.fsdesign") = 1.0
        Assert.Equal(109.0, CDbl(h.Run("FA_Vent_PF", "TIMEA")))
    End Sub

    <Fact>
    Public Sub CasingPartsListWeighsTheDrainPan()
        Dim h = Host()
        ' (1000 + 2 x 50) x (600 + 2 x 50 + 45) mm of 1.5 mm sheet of material 2.
        Assert.Equal(CStr(Math.Round(1.1 * 0.745 * Kg2 * 1.5)), h.Run("SK_DRAINPAN"))
        ' Cloth 0.5 x 3.62 m, profiles 1.8 x 3.6 m and corners 0.96 kg, whatever another part weighed before.
        h.Run("SK_WSGPRICE", "KG")
        Assert.Equal("9", h.Run("SK_FLEXPARTS", "KG", 1200, 600, 1, 80))
        ' Ready-made frames for two filter stages: 2 of 300 x 300 (302) at 20, 1 of 500 x 300 (305)
        ' at 30, and rails at 5 a kg: (85 + 200) x 800 and (190 + 200) x 1000 mm of 0.8 mm sheet.
        For Each kv In {("CO.OUT.FHnd", 2), ("CO.OUT.STP1.Fqta", 2), ("CO.OUT.STP1.SizeFA", 300), ("CO.OUT.STP1.SizeFB", 300),
                        ("CO.OUT.STP2.Fqta", 1), ("CO.OUT.STP2.SizeFA", 500), ("CO.OUT.STP2.SizeFB", 300), ("CO.OUT.STP3.Fqta", 0)}
            h.Host.Values(kv.Item1) = CDbl(kv.Item2)
        Next
        Assert.Equal(CStr(Math.Round(20 * 2 + 30 + 5 * (0.285 * 0.8 + 0.39) * Kg1 * 0.8, 2)), h.Run("SK_FILTERAILSFH", "PRS"))
    End Sub

    <Fact>
    Public Sub PulleyPriceAddsBeltsPulleysAndBushes()
        Dim h = Host()
        Assert.Equal("106.5", h.Run("PULPRICE")) ' 2 belts of 12.5, pulleys 40 + 25, bushes 9 + 7.5
        h.Host.Prices.Remove("BU-1610")
        Assert.Equal("", h.Run("PULPRICE"))
    End Sub

    <Fact>
    Public Sub MaterialsPanelsAndRoof()
        Dim h = Host()
        Assert.Equal("12.5", h.Run("PANELQM", 1))
        Assert.Equal("8", h.Run("PANELQM", 2))
        h.Host.Functions("SEMAT;MatID3") = 1.0
        h.Host.Values("SE.INP.Thk3") = 0.8
        Assert.Equal("20.5", h.Run("PANELQM", 1))
        Assert.Equal("0", h.Run("PANELQM", 2))
        Assert.Equal("MAT-AISI", h.Run("MATCOD", 2))
        ' Roof 1.2 x 3.0 m with an overhang on side 5: (1.2 + 0.1) x (3.0 + 0.05) x 1.1.
        Assert.Equal(CStr(Math.Round(1.3 * 3.05 * 1.1, 2)), h.Run("ROOFDATA", "QM"))
        ' Unit 5 of series 2 is 1300 x 1100 x 2500; its base frame, 100 high and 50 wide, of 2 mm:
        ' 2 x (1.3 + 2.5) m x 0.2 m.
        Assert.Equal("1100", h.Run("DGKData", "H"))
        Assert.Equal(CStr(Math.Round(7.6 * 0.2 * Kg1 * 2)), h.Run("SK_BASEFRAME", "KG"))
    End Sub

    <Fact>
    Public Sub ProfilesAndCasingAssemblyTime()
        Dim h = Host()
        ' Unit 1200 x 1000 x 3000, corners of 60: (1.14 + 0.94) x 4 + 2.94 x 4 m.
        Assert.Equal("20.08", h.Run("PROFILELEN"))
        Assert.Equal("19.14", h.Run("PROFILEKG"))
        ' Panels 10 m² x 6, profile 20.08 m x 2, 7 omega pieces x 1.5, rounded up.
        Assert.Equal(CStr(Math.Ceiling(10 * 6 + 20.08 * 2 + 7 * 1.5)), h.Run("CASINGASSTIME"))
        ' Cleaning: 10 m² at 0.5 (7 omega pieces) and 0.1, 12 profiles at 0.05, 10 m of omega at 0.3,
        ' 9.6 rounded up; the same on a second call.
        Assert.Equal("10", h.Run("CASINGLABTIME"))
        Assert.Equal("10", h.Run("CASINGLABTIME"))
        Assert.Equal(2, h.Run("TimeIndex", 1, 0.5)) ' 1.0 x 0.8 m: under 1 m², not under 0.5
    End Sub

    <Fact>
    Public Sub OpeningDetailDoorAndDrainPan()
        Dim h = Host()
        Assert.Equal("230;190;115;95", h.Run("GETOPDETAILX", 1000, 800))
        h.Host.Values("OP.OUT.ClassKz") = "C"
        Assert.Equal("230;0;65;115", h.Run("GETOPDETAILX", 1000, 800))
        Assert.Equal(450, h.Run("FA_DoorFT")) ' 100 + 300 - 25 + 40 = 415
        Assert.Equal("0", h.Run("SetDrainPan"))
    End Sub

    <Fact>
    Public Sub FieldValidatorsRoundSizesToTheGrid()
        Dim h = Host()
        Assert.Equal("CHANGE", h.Run("WIZ00E_FieldValidate", "un1.us.sizeb", 500))
        Assert.Equal(620.0, h.Host.GetValue("un1.us.sizeb"))
        Assert.Equal("CHANGE", h.Run("WIZ00E_FieldValidate", "un1.us.sizeh", 1000))
        Assert.Equal(1050.0, h.Host.GetValue("un1.us.sizeh"))
        Assert.Equal("OK", h.Run("WIZ00E_FieldValidate", "un1.us.name", 500))
        Assert.Equal("OK", h.Run("WIZ00_FormAfterSave"))
        Assert.Equal(160, h.Host.GetValue("GD.SER.RsL"))
        Assert.True(h.Run("CorrectVersionRG")) ' MSR key RG 0.0 of id 4
        Assert.Equal("RG 0.1", h.Host.GetValue("GD.MSR.key"))
        Assert.Equal(5, h.Host.GetValue("GD.MSR.id"))
    End Sub

    <Fact>
    Public Sub TransportEnvelopeCountsDoorsOnTheAirSide()
        Dim h = Host()
        ' Fan section 2100 wide, door 150 and damper 250 on side 2, air direction 2: 2350 fits a truck (2400).
        Assert.False(h.Run("FA_IngombroTotLaterale"))
        ' Air direction 1 puts them on the right and the joint's 130 on the left: 2480.
        h.Host.Functions("SEAIRDIR;1;2") = 1.0
        Assert.True(h.Run("FA_IngombroTotLaterale"))
        Assert.Equal("TR_L#13600@TR_P#2450@TR_H#2700", h.Run("FA_MaxDimMezzoTrasporto")) ' a truck's
        h.Host.Table("GD.AC").Rows.Add(2.0, "CONTAINER")
        Assert.Equal("TR_L#12000@TR_P#2290@TR_H#2570", h.Run("FA_MaxDimMezzoTrasporto")) ' a container's
    End Sub

    <Fact>
    Public Sub FanInletGuardTestPointsAndPressureLimit()
        Dim h = Host()
        Assert.False(h.Run("FA_FanGuard"))
        Assert.Equal({"ACADD;CO3;1167;1;INLETVF;"}, h.Host.Scripts)
        ' Two back, past an L section: the hand of the CFT fan, then of the FTH section's second component.
        h.Host.Values("UN.SE-1.OUT.classkz") = "L"
        h.Host.Values("UN.SE-1.CO1.OUT.fhnd") = "0"
        h.Host.Values("UN.SE-2.OUT.classkz") = "F"
        h.Host.Values("UN.SE-2.CO1.OUT.classkz") = "CFT"
        h.Host.Values("UN.SE-2.CO1.OUT.fhnd") = "1"
        h.Run("FA_FanGuard")
        Assert.Equal(2, h.Host.Scripts.Count)
        h.Host.Values("UN.SE-2.OUT.classkz") = "FTH"
        h.Host.Values("UN.SE-2.CO1.OUT.fhnd") = "0"
        h.Host.Values("UN.SE-2.CO2.OUT.fhnd") = "1"
        h.Run("FA_FanGuard")
        Assert.Equal(3, h.Host.Scripts.Count)
        Assert.False(h.Run("FA_PTS_AfterFan", "value"))
        h.Host.Values("UN.SE-1.OUT.classkz") = "L"
        h.Host.Values("UN.SE-2.OUT.classkz") = "VF"
        Assert.Equal(7, h.Run("FA_PTS_AfterFan", "value"))
        ' The VF section after this one has the components 12 and 13; 12 has the inlet guard.
        h.Host.Values("RT.OUT.revid") = 0.0
        h.Host.Values("UN.SE+1.OUT.classkz") = "VF"
        h.Host.Values("UN.SE+1.CO") = "12,13"
        Dim oAc As New DataTable("CO12.ac")
        oAc.Columns.Add("ID", GetType(Integer)) : oAc.Columns.Add("OUT.textext") : oAc.Rows.Add(1, "INLETVF")
        h.Host.Tables("CO12.ac") = oAc
        Assert.Equal("1;4", h.Run("FA_PTS_BeforeFan", "value"))
        ' Fan 900 Pa less 200 - 150 + 80 of the filter and 100 of the fan section, limit 1200.
        Assert.Equal(670, h.Run("FA_ControlDBLimit", "V"))
        Assert.Equal(0, h.Run("FA_ControlDBLimit", "T"))
        Assert.Equal(1200, h.Run("FA_ControlDBLimit", "L"))
        h.Host.Values("CO.OUT.FAB.fabid") = 102.0
        h.Host.Values("CO.OUT.code") = "UE005X"
        Assert.Equal(1, h.Run("FA_ControlDBLimit", "T")) ' 670 over the 650 of UE005
    End Sub

    <Fact>
    Public Sub CoilFreezeProbeProductionDataGasketAndStampCheck()
        Dim h = Host()
        Assert.Equal(1, h.Run("FA_ControlFreezeProbe", 2))
        Assert.Equal(0, h.Run("FA_ControlFreezeProbe", 1))
        ' Coil 17, "30 AC (0,12-0,35-1,5)": water (H2O), tube 0.35 after material 3, fin 0.12, 20 tubes
        ' in 4 rows, 820 long, distributor 373 of "373x25"; FA_DatiBatteria leaves HCI and HCS "ERROR".
        Assert.Equal("@F1#17@F2#H2O@F3#30.35@F4#2-_LISCIA@F5#20@F6#4@F7#820@F8#2.4@F9#10@F10#1@F11#4" &
                     "@F13#0.12@F14#DN40@F15#DN40@F16#1@F18#08BAR@F19#1@F20#373@F21#17@F23#41.25" &
                     "@F24#H2O-5@F25#ERROR@F26#ERROR", h.Run("FA_Prod_AssiemeBA"))
        ' Base 1000 - 9 is less than hairpins 65 + coil 820 + nipples 65 + collector 54 (conin 40, fabid 20).
        Assert.Equal(1, h.Run("FA_StampErrorBA", 1, "Length"))
        Assert.Equal(0, h.Run("FA_StampErrorBA", 1, "Width")) ' no such rule
        ' Gaskets of a steam coil (CH1) in a section 800 high, 1000 wide and 1500 long inside.
        Assert.Equal(CInt((12 * 800 + 4 * 1000 + 16 * 1500 + 1507.2) / 1000), h.Run("FA_GuarnizioneHT"))
    End Sub

    <Fact>
    Public Sub SelectionRulesCodesAndReports()
        Dim h = Host()
        ' 10000 m³/h over 2 x 2 fans through a 1.2 x 0.9 m opening.
        Assert.Equal(2500.0, h.Run("FA_CorrectFanDataOPandJS", "OP3", "airflow"))
        h.Run("FA_CorrectFanDataOPandJS", "OP3", "velocity")
        Assert.Equal(Math.Round(2500 / 3600 / 1.2 / 0.9, 2), h.Host.GetValue("OP3.OUT.velo"))
        h.Run("FA_CorrectFanDataOPandJS", "OP3", "size")
        Assert.Equal("/ERRORE", h.LastArg.Command)
        Assert.Equal(20.0, h.Run("FA_NmSerr", "CLA3")) ' 1.0 x 2.5 m
        Assert.Equal(15.0, h.Run("FA_NmSerr", "XYZ")) ' the torque
        Assert.Equal("RG400", h.Run("FA_VE_F", "F01"))
        Assert.False(h.Run("FA_VForVRsection"))
        ' The electrical panel, 600 wide and centred in the 2000 long section (673 to 1327), meets
        ' RT1 (800 to 1300), whose top, 900 + 200, is above the 1000 - 50 free over the panel.
        Assert.Equal(2, h.Run("FA_ControlPosQE", "side"))
        Assert.True(h.Run("FA_ControlPosQE", "test"))
        Assert.False(h.Run("FA_ExistQE"))
        h.Host.Values("SC12.OUT.classkz") = "ELP"
        Assert.True(h.Run("FA_ExistQE"))
        Assert.Equal("ANGV2", h.Run("FA_ANGOLARE", "PVCV", 50, "G"))
        ' Accessory 160: 160 mod 75 + 75 is 85, taken, as is 85 + 75, so 86.
        Assert.Equal(86, h.Run("NumbAssForMSR"))
        Assert.Equal(1, h.Run("FA_FilFHinclined", 1, "FR")) ' FM12 has an F8 stage
        Assert.Equal("Fast", h.Run("FA_UserCompany")) ' user 7 of level 8
        Assert.False(h.Run("IsInternalUser"))
        Assert.True(h.Run("db2reg"))
    End Sub

    <Fact>
    Public Sub DuctUnder800TakesTheUninsulatedCodesAndGrillesDeductTheFans()
        Dim h = Host()
        For Each kv In {("SC.OUT.Width", 400), ("SC.OUT.Height", 300), ("SC.INP.Depth", 200), ("SE.CO1.CAD.ConV3", 100), ("GD.CT.Thick", 50)}
            h.Host.Values(kv.Item1) = CDbl(kv.Item2)
        Next
        ' 0.35 x 1.44 m of 0.6 mm material 2, flange 20: 0.6 x 1.4 + 0.2.
        Assert.Equal(CStr(Math.Round(0.35 * 1.44 * Kg2 * 0.6 + 0.6 * 1.4 + 0.2)), h.Run("SK_DUCTFORFAN", "KG"))
        h.Host.Functions("VFSHEETPAN") = 1.0
        For Each kv In {("SE.CO1.CAD.Mount", 1), ("SE.CO1.CAD.sdbshei", 100), ("SE.CO1.CAD.bfrmhei", 40),
                        ("SE.CO1.OUT.SizeA", 300), ("SE.CO1.OUT.SizeB", 300), ("SE.CO1.INP.Fqta", 2)}
            h.Host.Values(kv.Item1) = CDbl(kv.Item2)
        Next
        ' 1000 x 800 less 2 openings of 300 x 300, 2 mm of material 1; the price deducts nothing up to 1240.
        Assert.Equal(CStr(Math.Round((0.8 - 2 * 0.09) * Kg1 * 2)), h.Run("SK_PLUGFANFIXINGPARTS", "KG"))
        Assert.Equal(CStr(Math.Round(0.8 * Kg1 * 2 * 5, 2)), h.Run("SK_PLUGFANFIXINGPARTS", "PRS"))
    End Sub

    <Fact>
    Public Sub MissingRowsAndASixthDamperCodeGiveNoError()
        Dim h = Host()
        h.Host.Values("UN1.US.UnitID") = 6.0 ' no row in tblUnitC05
        h.Host.Functions("GETACTID;AC") = -1.0
        Dim aCodes() As String = {"A", "B", "C", "D", "E", "A"}
        For i As Integer = 0 To aCodes.Length - 1
            h.Host.Values("CO.OUT.SWD" & (i + 1) & ".code") = aCodes(i)
        Next
        Using oBoxes As New MessageBoxAnswer("OK")
            Assert.Equal("0", h.Run("DGKData", "D"))
            Assert.Equal(-1, h.Run("NumbAssForMSR"))
            Assert.Equal("2", CStr(h.Run("FA_Ammortizzatore", "N", 0)))
            Assert.Equal("E", h.Run("FA_Ammortizzatore", "C", 4))
            Assert.Equal(0, oBoxes.Count) ' no "Error on execute macro"
        End Using
    End Sub

    <Fact>
    Public Sub FallbacksTakeTheUnitAirflowAndTheRoofArea()
        Dim h = Host()
        h.Host.Values("SE.OUT.classkz") = "VF"
        h.Host.Values("SE.CO1.OUT.fqtat") = 3.0
        h.Host.Values("SE.CO1.INP.airflow") = "?"
        Assert.Equal(3000.0, h.Run("FA_CorrectFanDataOPandJS", "OP3", "airflow")) ' 9000 of the unit over 3 fans
        ' A roof larger than RoofQ 3 m² is shortened to 3 / (1.2 + 0.1) m, so its padded area is 3 m².
        h.Host.Values("DS.OUT.RoofQ") = 3.0
        Assert.Equal(CStr(Math.Round(3 * 1.1, 2)), h.Run("ROOFDATA", "QM"))
    End Sub
End Class
