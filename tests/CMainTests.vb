''' <summary>The commands of CMain's handlers, run through Execute as the host calls them.</summary>
Public Class CMainTests

    <Fact>
    Public Sub UnknownCommandsAreNotFound()
        Dim h As New HostRun
        h.Run("NOSUCHCMD")
        Assert.False(h.LastFound)
        h.Run("P_ANY")
        Assert.False(h.LastFound)
        h.Run("FA_SiglaEurovent", "ABC")
        Assert.True(h.LastFound)
    End Sub

    <Fact>
    Public Sub CommonCommandCorrectsPlateRecoveryPressureDrops()
        Dim h As New HostRun
        Assert.Equal(1, h.Run("FA_CorreggiRecuperatorePiastre"))
        Assert.Equal("/OK", h.LastArg.Command)
        Assert.Equal(108.0, CDbl(h.Host.GetValue("CO.OUT.dpa1")), 6)
        Assert.Equal(151.2, CDbl(h.Host.GetValue("CO.OUT.SMD.dpa2")), 6)
    End Sub

    <Fact>
    Public Sub SerInternaFollowsTheJoinSection()
        Dim h As New HostRun
        Assert.Equal("3", h.Run("E_SerInterna"))
        h.Host.Values("SC2.INP.Internal") = 0.0
        Assert.Equal("2", h.Run("E_SerInterna"))
        h.Host.Values("OP.OUT.classkz") = "C"
        Assert.Equal("0", h.Run("E_SerInterna"))
    End Sub

    <Fact>
    Public Sub GetPTByGivesTheSizeOfTheTaggedSection()
        Dim h As New HostRun
        Assert.Equal(820, h.Run("E_GetPTBy", "PT1", "W"))
        Assert.Equal(640, h.Run("E_GetPTBy", "PT1", "H"))
        Assert.Equal(0, h.Run("E_GetPTBy", "PT9", "W"))
    End Sub

    <Fact>
    Public Sub PanelLayoutSplitsAnOversizedPanel()
        Dim h As New HostRun
        Dim sLayout As String = h.Run("E_PANLAYOUT", "", 0, 0, 2400, 2600)
        Assert.Equal("/OK /END", h.LastArg.Command)
        ' PTD section, heights 1800 and 2000: the horizontal split moves by (2000-1800)/2-30.
        Assert.Equal({"LAYOUT", "SPLITH; 1; 1370", "SPLITV; 1200; 1", "SPLITV; 1200; 2599"}, Lines(sLayout))
        h.Host.Values("SE1.OUT.ClassKz") = "X"
        Assert.Equal({"LAYOUT", "SPLITH; 1; 1300", "SPLITV; 1200; 1", "SPLITV; 1200; 2599"}, Lines(h.Run("E_PANLAYOUT", "", 0, 0, 2400, 2600)))
    End Sub

    Private Shared Function Lines(ByVal sText As String) As String()
        Return sText.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub SelectRowsRanksFansAndDisableRowsDropsTheWorst()
        Dim h As New HostRun
        h.Run("PRIO_SETWVAL", "CFANR", 40)
        Assert.Equal("OK", h.Run("PRIO_SELECTROWS", "CFANR", 1, "", 0, -1, ""))
        Assert.Equal({3, 2, 2, 3, 4}, h.Flags())
        h.Run("PRIO_DISABLEROWS", "CFANR", 0, "", 0, 0, "", 2)
        Assert.Equal({0, 2, 2, 0, 0}, h.Flags())
    End Sub

    <Fact>
    Public Sub DisableRowsRaisesAThresholdBelowEveryFlag()
        Dim h As New HostRun
        h.Run("PRIO_SELECTROWS", "CFANR", 1, "", 0, 100, "")
        Dim aBefore() As Integer = h.Flags()
        h.Run("PRIO_DISABLEROWS", "CFANR", 0, "", 0, 0, "", 1)
        Dim iMin As Integer = aBefore.Min
        Assert.Equal(aBefore.Select(Function(f) If(f <= iMin, f, 0)).ToArray, h.Flags())
    End Sub

    <Fact>
    Public Sub StatisticsWriteOneRowPerPosition()
        Dim h As New HostRun
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "stat_" & Guid.NewGuid.ToString("N") & ".xlsx")
        Using New DialogAnswer(sFile)
            Assert.Equal("NOUPDATE", h.Run("STAT_Startup"))
        End Using
        Assert.Equal("OK", h.Run("STAT_WriteStatistic"))
        Assert.Equal("OK", h.Run("STAT_EndUp"))
        Using oBook As New XLWorkbook(sFile)
            Dim oSheet = oBook.Worksheet("Statistcs")
            Assert.Equal("P-2026-118", oSheet.Cell(2, 1).GetString)
            Assert.Equal(2026.0, oSheet.Cell(2, 4).GetDouble)
            Assert.Equal(3.0, oSheet.Cell(2, 6).GetDouble) ' 9 December 2026 is a Wednesday
            Assert.Equal(1.0, oSheet.Cell(2, 7).GetDouble)
            Assert.Equal("RT", oSheet.Cell(2, 8).GetString)
            Assert.Equal(4.2, oSheet.Cell(2, 14).GetDouble)
            Assert.Equal(3.6, oSheet.Cell(2, 23).GetDouble)
            Assert.Equal(11000.0, oSheet.Cell(2, 20).GetDouble)
        End Using
        File.Delete(sFile)
    End Sub

    <Fact>
    Public Sub StatisticsStartupCancelledAborts()
        Dim h As New HostRun
        Using New DialogAnswer(Nothing)
            Assert.Equal("ABORT", h.Run("STAT_Startup"))
        End Using
        Assert.Equal("OK", h.Run("STAT_EndUp"))
    End Sub
End Class
