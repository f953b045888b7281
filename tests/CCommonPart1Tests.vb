''' <summary>
''' CCOMMON part 1 (casing, coils, transport, humidifiers, dampers, recuperator codes): one test per purpose group, run through
''' CMain.Execute on data/ccommon1.txt (the host example's data).
''' </summary>
Public Class CCommonPart1Tests

    Private Shared Function Host() As HostRun
        Return New HostRun("ccommon1.txt")
    End Function

    <Fact>
    Public Sub CasingPanelsAndProfiles()
        Dim h = Host()
        ' DS 1500 x 1700 x 1534, frame GG: profiles 1.37, 1.586 and 1.336 m, each + 0.04.
        Assert.Equal(8.47, h.Run("FA_DSPANELMQ", 1))
        Assert.Equal(1.94, h.Run("FA_DSPANELMQ", 2))
        Assert.Equal(0.0, h.Run("FA_DSPANELMQ", 9))
    End Sub

    <Fact>
    Public Sub ComponentPriceWeightAndTime()
        Dim h = Host()
        h.Host.Values("CO.OUT.Width") = 1200.0
        ' 1.6 x 0.195 m at 2 mm and 1.436 x 0.123 m at 1.5 mm of material 1 (7.85 kg/m2/mm, 2.5/kg).
        Assert.Equal(6.98, h.Run("FA_Batterie", "PESO"))
        Assert.Equal("17.45", h.Run("FA_Batterie", "PREZZO"))
        Assert.Equal("7.9", h.Run("FA_GETPRICE", "Cerniera_Alluminio"))
        Assert.Equal("-1", h.Run("FA_GETPRICE", "NOSUCHPART"))
        Assert.Equal("/ERRORE", h.LastArg.Command)
        ' A partition 900 high takes the lowest catalogued height above it, 1000: 40 x 0.9 for each of
        ' the 2 pieces of 2500 wide.
        Assert.Equal(72.0, h.Run("FA_SEP_PACCO", "PREZZO"))
    End Sub

    <Fact>
    Public Sub CoilData()
        Dim h = Host()
        ' CH3 without LCOLL is centred: (1440 - 10 - 1200) / 2.
        Assert.Equal("115", h.Run("FA_DatiBatteria", "SPFORCINE"))
        Assert.Equal("2225", h.Run("FA_DatiBatteria", "PREZZO"))
        Assert.Equal("1/2""", h.Run("FA_DatiBatteria", "DIAMETROTUBI"))
        ' Width 1440 against the 1300 selected: 10.8 % over 4 rows x 2.
        Assert.Equal("+1% Max", h.Run("FA_DatiBatteria", "VARIAZIONE"))
        h.Host.Values("SE.CO1.OUT.geo") = 25.0
        Assert.Equal("3/8""", h.Run("FA_DatiBatteria", "DIAMETROTUBI"))
        Assert.Equal("", h.Run("FA_DatiBatteria", "NOSUCHITEM"))
        Assert.Equal("/OK", h.LastArg.Command)
        ' 4 rows of 50 mm, 250 deep: capped at 160, but a CK2 coil keeps its depth.
        Assert.Equal(160, h.Run("FA_SpessoreBatteriaSE"))
        h.Host.Values("SE.CO1.OUT.classkz") = "CK2"
        Assert.Equal(250, h.Run("FA_SpessoreBatteriaSE"))
    End Sub

    <Fact>
    Public Sub StandardSizesAndDampers()
        Dim h = Host()
        ' 1 m3/s through 300 x 300 is over 10 m/s, so the height goes to 450.
        Assert.Equal(450.0, CDbl(h.Run("FA_Serranda_S_H", "300", "3600", "1500")))
        Assert.Equal(610, h.Run("FA_Serranda_S_H", "500"))
        Assert.Equal(0, h.Run("FA_Serranda_S_H", "0"))
    End Sub

    <Fact>
    Public Sub TransportLimitsAndSplitting()
        Dim h = Host()
        ' Truck 2700 less 40, the roof 40, 120 and the base frame 100.
        Assert.Equal(2400, h.Run("FA_MisureMax", "A"))
        Assert.Equal(13600, h.Run("FA_MisureMax", "L"))
        Assert.Equal(0, h.Run("FA_MisureMax", "X"))
        Dim sSplit As String = h.Run("DSEXPORTSPLIT", "1", "0", "0", "2400")
        Assert.Equal({"Sotto+Ruota; 1500; 1800; 1534; 550;0; 2400;Rot E1", "Sopra; 1500; 893; 1534; 350;0; 2400;Rot E2"},
                     sSplit.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries))
        ' Without the compressor's position the unit ships whole, with the parts of DS.SE's sections.
        h.Host.Values("SC21.INP.PosZ") = 0.0
        h.Host.Values("DS.SE") = "5,6"
        sSplit = h.Run("DSEXPORTSPLIT", "1", "0", "0", "2400")
        Assert.Equal({"; 1500; 1870; 1534; 900;0; 2400;DS 1", "PROD; 275; 712; 365; 22;0; 2400;Prod E1",
                      "Lupo; 300; 500; 800; 99;0; 2400;Lupo E2", "VT; 400; 300; 600; 99;0; 2400;VanoT E3"},
                     sSplit.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries))
        ' A product code of three characters matches no product, and a room size without its height gives no line.
        h.Host.Values("SE5.CO1.OUT.code") = "UE1"
        h.Host.Values("SE6.CAD.xvtstore") = "600x400"
        sSplit = h.Run("DSEXPORTSPLIT", "1", "0", "0", "2400")
        Assert.Equal({"; 1500; 1870; 1534; 900;0; 2400;DS 1", "PROD; 1500; 1870; 1534; 900;0; 2400;Prod E1", "Lupo; 300; 500; 800; 99;0; 2400;Lupo E2"},
                     sSplit.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub SplitPackagesKeepTheUnitSize()
        Dim h = Host()
        ' A 2000 high unit: the 600 wheel and the lower part are over the truck's 2700, so the wheel ships alone.
        h.Host.Values("DS.OUT.Height") = 2000.0
        h.Host.Values("DS.SE1.CO1.OUT.height") = 600.0
        Dim sSplit As String = h.Run("DSEXPORTSPLIT", "1", "0", "0", "2400")
        Assert.Equal({"Ruota; 600; 600; 400; 200;0; 2400;Rot E1", "Sotto; 1500; 857; 1534; 350;0; 2400;Rot E2", "Sopra; 1500; 1193; 1534; 350;0; 2400;Rot E3"},
                     sSplit.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries))
        ' A plate of 1500 x 800 in a unit 2600 wide ships as two sets, each half the unit's width.
        h.Host.Values("DS.SE1.OUT.ClassKz") = "PTD"
        h.Host.Values("DS.OUT.Width") = 2600.0
        h.Host.Values("DS.SE1.CO1.OUT.ptuk") = 1500.0
        h.Host.Values("DS.SE1.CO1.OUT.ptul") = 800.0
        sSplit = h.Run("DSEXPORTSPLIT", "1", "0", "0", "2400")
        Assert.Equal({"Sotto1; 1300; 857; 1534; 175;0; 2400;Rec E1", "Sopra1; 1300; 1193; 1534; 175;0; 2400;Rec E2", "Piastra1; 400; 1500; 1500; 100;0; 2400;Rec E3",
                      "Sotto2; 1300; 857; 1534; 175;0; 2400;Rec E4", "Sopra2; 1300; 1193; 1534; 175;0; 2400;Rec E5", "Piastra2; 400; 1500; 1500; 100;0; 2400;Rec E6"},
                     sSplit.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub OpeningsJointsAndDoors()
        Dim h = Host()
        ' A key door: one handle, one key handle, two reinforcements, three hinges.
        Assert.Equal(75.6, h.Run("FA_DOOR", "PREZZO"))
        Assert.Equal("", h.Run("FA_DOOR", "PESO")) ' no weights given
        h.Host.Values("SC5.Out.width") = 300.0
        h.Host.Values("SC5.Out.height") = 280.0
        h.Host.Values("SC5.inp.lmq") = 1.0
        Assert.Equal(1, h.Run("FA_checkJS", "5"))
        h.Host.Values("SC5.Out.width") = 290.0
        Assert.Equal(0, h.Run("FA_checkJS", "5"))
        ' The base frame AC13 of material 5 gives the compartment's field 7 its code.
        Assert.Contains("@7#AISI@", h.Run("FA_R_Vano", "P"))
    End Sub

    <Fact>
    Public Sub HeatRecoveryAndFans()
        Dim h = Host()
        Assert.Equal("PTO", h.Run("FA_PTCPTO", "S"))
        h.Host.Values("SE.CO2.OUT.STP1.Power") = 11.0
        Assert.Equal("PTC", h.Run("FA_PTCPTO", "S"))
        Assert.Equal("|#23;Recuperator|#111;Hoval|#225;ERI", h.Run("DropDownCPTFabid", "", ""))
        h.Host.Values("GD.DES.fmode") = 4.0
        Assert.Equal("|#23;Recuperator|#111;Hoval", h.Run("DropDownCPTFabid", "", ""))
        ' A plate exchanger of plant 111 with bypass 3: the air direction turns USK into ZSK.
        For Each kv In {("CO.OUT.classkz", "CPT"), ("CO.OUT.FAB.fabid", "111"), ("CO.INP.withby", "3"), ("CO.INP.byout", "0"),
                        ("CO.INP.byopst", "0"), ("CO.INP.matid3", "1"), ("SE.INP.rside", "0")}
            h.Host.Values(kv.Item1) = kv.Item2
        Next
        Assert.Equal("G-ZSK-1", h.Run("FA_ReplaceREC", "G-USK-1"))
        h.Host.Functions("SEAIRDIR") = 2.0
        Assert.Equal("G-USK-1", h.Run("FA_ReplaceREC", "G-USK-1"))
        ' Bypass and outlet both on side 1 turn the code back: ZSK into USK and, with bypass 1, XSK into BSK.
        h.Host.Values("CO.INP.byopst") = "1" : h.Host.Values("SE.INP.rside") = "1"
        Assert.Equal("G-USK-1", h.Run("FA_ReplaceREC", "G-ZSK-1"))
        h.Host.Values("CO.INP.withby") = "1"
        Assert.Equal("G-BSK-1", h.Run("FA_ReplaceREC", "G-XSK-1"))
    End Sub

    <Fact>
    Public Sub TechnicalRoomPricesItsProfilesByTheirLength()
        Dim h = Host()
        h.Host.Values("AC.OUT.matid") = 1.0
        h.Host.Tables("tblMat").Rows.Add(101.0, 0.0, 0.0, "Wool", "LR")
        For Each r As DataRow In h.Host.Tables("tblMat").Rows
            r("MatKg") = 0.0
        Next
        h.Host.Prices("PRO-P30") = 10
        h.Host.Prices("Angolo_VT") = 1
        ' The sheets weigh nothing here: 4 corners at 1, profiles 0.6 x 2 + 1.78 x 2 + 0.45 x 4 = 6.56 m at 10.
        Assert.Equal(69.6, CDbl(h.Run("FA_Vano_Tecnico", "PREZZO", "700x500x2000")), 6)
    End Sub

    <Fact>
    Public Sub PlanePointWithoutAHeightIsNoSecondFloor()
        Dim h = Host()
        h.Host.Values("SE.CAD.npoint") = "0,0,"
        Using oBoxes As New MessageBoxAnswer("OK")
            Assert.Equal(0, h.Run("FA_Piano_Due"))
            Assert.Equal(False, h.Run("FA_PianoDue", "SE"))
            h.Host.Values("SE.CAD.npoint") = "0,350"
            Assert.Equal(0, h.Run("FA_Piano_Due"))
            Assert.Equal(False, h.Run("FA_PianoDue", "SE"))
            Assert.Equal(0, oBoxes.Count) ' no "Error on execute macro"
        End Using
        h.Host.Values("SE.CAD.npoint") = "0,0,350"
        Assert.Equal(1, h.Run("FA_Piano_Due"))
    End Sub

    <Fact>
    Public Sub HumidifierParts()
        Dim h = Host()
        Assert.Equal("EL-OC15;Produttore EL-OC;1;0|DV21-1200;Distributore DV;2;0|DS22;Tubo Vapore TPV;8;0|" &
                     "KS-10;Tubo Condensa EPDM;8;0|RACK-EL-M;Supporto Prod Esterno RACK-EL-M;1;0", h.Run("makeCodeCondair"))
        Assert.Equal("CND-EL15 Generatore di vapore EL15(400V)+DV21", h.Run("FA_HumData", 1, "DESC"))
    End Sub

    <Fact>
    Public Sub CasingBuildUpAndAcousticClass()
        Dim h = Host()
        ' 42 at 1.2 mm, 5 at 0.6 mm, insulation 104.
        Assert.Equal(506, h.Run("FA_GetIndiceSonoro"))
        Assert.Equal("PZL10", h.Run("FA_ModelBox", "MODELBOX"))
        h.Host.Values("GD.CQ.MatID7") = 999.0
        Assert.Equal(0, h.Run("FA_GetIndiceSonoro"))
        Assert.Equal("/ERRORE", h.LastArg.Command)
    End Sub

    <Fact>
    Public Sub PositionAndRanking()
        Dim h = Host()
        ' Sections S, VF, WTK, VR; the active one, SE4, is the second fan section.
        Assert.Equal(2, h.Run("FA_SECOUNT", "SE", "VF,VR"))
        h.Host.Functions("GETACTID;SE") = 3.0
        Assert.Equal(0, h.Run("FA_SECOUNT", "SE", "VF,VR"))
    End Sub

    <Fact>
    Public Sub MicrowaveNextToAFanButNotInARecoverySection()
        Dim h = Host()
        h.Host.Functions("GETACTID;RT") = 1.0
        h.Host.Values("UN.SE+1.OUT.classkz") = "VF"
        h.Host.Values("SE.OUT.classkz") = "RTC"
        Assert.Equal(-1, h.Run("SetMicroNearFan"))
        h.Host.Values("SE.OUT.classkz") = "S"
        Assert.Equal(1, h.Run("SetMicroNearFan"))
        Assert.Equal({"ACADD;RT1;501;1;MICRO;"}, h.Host.Scripts)
    End Sub

    <Fact>
    Public Sub HostEventsAndFileNames()
        Dim h = Host()
        Assert.Equal("0001_P-2026-118_AHU-1_PRICE_SUM", h.Run("MakeFileNameEx", "x", "PRS", "16"))
        Assert.Equal("x", h.Run("MakeFileNameEx", "x", "NOSUCHTYPE", "1"))
        ' The recirculation unit RT1 gets a microwave; with the MSR on, RT2's moves into the wall.
        Assert.Equal(1, h.Run("SetMicroCorrect"))
        h.Host.Values("GD.MSR.active") = 1.0
        Assert.Equal(1, h.Run("SetMicroCorrect"))
        Assert.Equal({"ACADD;RT1;501;1;MICRO;", "ACADD;RT1;502;1;MICROW;" & vbCrLf & "ACREMOVE;AC77" & vbCrLf & "ACADD;RT2;502;1;MICROW;"}, h.Host.Scripts)
        ' A loaded position of casing 1 takes the model box's casing and recalculates everything.
        h.Host.Values("GD.CT.ID") = 1.0
        h.Run("AfterPositionLoad")
        Assert.Equal(3, h.Host.GetValue("GD.CT.ID"))
        Assert.Equal("Panel 50 mm, rock wool", h.Host.GetValue("GD.CT.classtx"))
        Assert.Equal({"GD 0", "SE 1", "SE 2", "SE 3", "SE 4", "RT 1", "RT 2"}, h.Host.CalcFlags)
        Assert.Contains("Setting MoldelBox PZL10", h.Host.Errors.Single)
        Assert.Equal(2, h.Run("IsProd2")) ' level 8 may open MENU_PROD2
    End Sub

    <Fact>
    Public Sub SelectionDialogKeepsTheChosenLevel()
        Dim h = Host()
        Using New FormAnswer(Sub(f) CType(f.Controls.Find("iLevel", True).Single, ComboBox).SelectedIndex = 0)
            Assert.Equal("", h.Run("B_UVSTICK"))
        End Using
        Assert.Equal("iLevel;1", h.Host.GetValue("SE.CAD.xuvstick"))
        Assert.Equal("1", h.Run("FA_ACC_SPLIT", "UVS", 1, 2))
        Using New FormAnswer(Nothing)
            h.Run("B_UVSTICK")
        End Using
        Assert.Equal("iLevel;1", h.Host.GetValue("SE.CAD.xuvstick")) ' cancelled: kept
    End Sub

    <Fact>
    Public Sub StringAndExpressionHelpers()
        Dim h = Host()
        Assert.Equal(True, h.Run("TF", "GD.DES.fmode", ">=2"))
        Assert.Equal(False, h.Run("TF", "GD.DES.fmode", "<2"))
        Assert.Equal(False, h.Run("TF", "GD.DES.fmode", "2"))
        Assert.Equal("YES", h.Run("FA_IF", "GD.DES.fmode", "3", "YES", "NO"))
        Assert.Equal("b", h.Run("FA_SPLIT", "a-b-c", "-", 2))
        Assert.Equal("", h.Run("FA_SPLIT", "a-b-c", "-", 4))
        Assert.Equal("x-2", h.Run("FA_ReplaceTxt", "x-1", "1", "2"))
    End Sub

    ''' <summary>Answers the next CSelectorEx dialog: sets it up with the action and presses OK, or Cancel when there is none.</summary>
    Private Class FormAnswer
        Implements IDisposable
        Private ReadOnly mTimer As New Timer With {.Interval = 200}

        Public Sub New(ByVal aSetUp As Action(Of Form))
            AddHandler mTimer.Tick, Sub()
                                        Dim oForm As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Name = "CSelectorEx")
                                        If oForm Is Nothing Then Return
                                        mTimer.Stop()
                                        If aSetUp IsNot Nothing Then aSetUp(oForm)
                                        Dim sButton As String = If(aSetUp Is Nothing, "Cancel", "OK")
                                        All(oForm).OfType(Of Button).First(Function(b) b.Text = sButton).PerformClick()
                                    End Sub
            mTimer.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mTimer.Dispose()
        End Sub
    End Class
End Class
