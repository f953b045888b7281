' Derives configuration data for MyMSR and writes it into the shared O value store. FanSetType
' reconciles the plug-fan flags in xActivateFields with the selected controller flag. WriteOpts
' serialises the active questions and their answers into a delimited table.
' DefinitivelyStringParts builds the parts table from RequiredCode plus a closing version row,
' then derives box dimensions from myQE. AllComponentsCalculated checks, for each component of
' each UTA section, whether the matching CO or SC entry in O reports calc 2. Both tables use "|"
' between fields and "§" between rows, with a header row naming each column and its type.
Imports AdvanceSteelTypes
Imports DrakeUI.Framework

Partial Public Class MyMSR

#Region "Fan"

    Public Sub FanSetType()

        ' Acts only when some plug-fan flag is already set. With bCarel the choice collapses to
        ' bPlugFan alone. With bSauter it moves to bPlugFanMan or bPlugFanRip, depending on the UN
        ' value of the VF section.
        If xActivateFields("bPlugFan") Or xActivateFields("bPlugFanMan") Or xActivateFields("bPlugFanRip") Then

            If xActivateFields("bCarel") Then

                xActivateFields("bPlugFan") = True

                xActivateFields("bPlugFanMan") = False
                xActivateFields("bPlugFanRip") = False

            ElseIf xActivateFields("bSauter") Then

                ' These flags are only ever set here, never cleared, so a VF section with any
                ' other UN value leaves bPlugFanMan and bPlugFanRip as they were.
                For Each mysec As xSection In UTA
                    If mysec.name = "VF" Then

                        If mysec.UN = manageUnit.One Then
                            xActivateFields("bPlugFanMan") = True

                        ElseIf mysec.UN = manageUnit.Two Then
                            xActivateFields("bPlugFanRip") = True

                        End If
                    End If
                Next

                xActivateFields("bPlugFan") = False
            End If
        End If

    End Sub

#End Region

#Region "ADV STEEL"

    Public Sub WriteOpts()

        Dim xstr As String = String.Empty
        Dim ord As Integer = 1
        xstr = "ID;S|Srt;I|Ref;S|Tp;S|Sel;I|Qta;D|Meh;S|Txt;S|Inf;S|LKey;S§"

        For i = 0 To AllQuestions.CountQuestions - 1
            If AllQuestions.IsActiveQuestion(i) Then
                ' ord numbers question rows and answer rows in one running sequence. Answer IDs
                ' combine both indexes, so answer 0 of question 2 becomes Id2opz-0.
                xstr &= "|" & ord & "|GD|T|0|" & "||" & AllQuestions.GetQuestionText(i) & "§"
                ord += 1
                For j As Integer = 0 To AllQuestions.CountAnswerQ(i) - 1
                    Dim ch = 0
                    If AllQuestions.IsCheckedAnswerQ(i, j) Then ch = 1
                    xstr &= "Id" & i & "opz-" & j & "|" & ord & "|GD|O|" & ch & "|" & 0 & "||" & AllQuestions.GetAnswerText(i, j) & "|§"
                    ord += 1
                Next
            End If
        Next
        ' Drops the trailing separator. After an answer row the last two characters "|§" are
        ' removed; with no active question only the header's final "§" is removed.
        xstr = xstr.Substring(0, xstr.Length - If(xstr.EndsWith("|§", StringComparison.Ordinal), 2, 1))
        O.SetValue("GD.MSR.opts") = xstr

    End Sub

    Public Function DefinitivelyStringParts() As String

        Dim xstr As String = String.Empty

        numberOfSinglePart = 0
        myQE.ResetQE()
        ResetPID()

        xstr = "ID;I|Ref;S|Tp;I|Fab;I|Code;S|Txt;S|Inf;S|Qta;D|Meh;S|Vmin;S|Vmax;S|Vdef;S|BRem;S|P01;I|P02;I|P03;I|P04;I|P05;I|P06;I|P07;I|P08;I|P09;I|P10;I|P11;I|P12;I|P13;I|P14;I|Prs;D|Fass;I|DTp;I|Gass;I|Dgrp;S|LKey;S§"

        Dim ret = RequiredCode()
        ' An empty RequiredCode result aborts with an empty string, before the closing row,
        ' finalOutputString or the dimension values are set.
        If ret = "" Then Return ""
        xstr &= ret

        xstr &= "99|GD|1|99|" & sVersion & "|" & sVersion & "||1||||||||||||||||||||1||6|||"

        finalOutputString = xstr

        ' Dimensions are cut from dimensionBox at its letter markers. For "H1200L800P600+50",
        ' width is 800, height is 1200 and depth is 600.
        O.SetValue("GD.MSR.elpwidth") = StringEx.Split(StringEx.Split(myQE.dimensionBox, "L", False)(1), "P", False)(0)
        O.SetValue("GD.MSR.elpheight") = StringEx.Split(StringEx.Split(myQE.dimensionBox, "L", False)(0), "H", False)(1)
        O.SetValue("GD.MSR.elpdepth") = StringEx.Split(StringEx.Split(myQE.dimensionBox, "P", False)(1), "+", False)(0)

        Return xstr

    End Function


    Public Function AllComponentsCalculated() As Boolean

        Dim check As Boolean = True

        Dim index As Integer = -1

        Dim xcode As String = String.Empty
        Dim xclasstyp As String = String.Empty

        For Each xs As xSection In UTA
            For i As Integer = 0 To xs.components.Count - 1
                index = xs.NumberOfComponentAt(i)
                xcode = xs.ComponentAt(i)

                xclasstyp = String.Empty

                ' Skips components whose code is "?" and whose index is not positive. Codes
                ' matching neither the CO classkz nor the SC classtx are not checked either.
                If xcode <> "?" Or index > 0 Then

                    If xcode = O.GetValue("CO" & index & ".OUT.classkz") Then

                        xclasstyp = "CO"

                        ' Returns False at the first matched component whose calc value is not 2.
                        ' An empty UTA yields True.
                        If O.GetValue(xclasstyp & index & ".INP.calc") <> 2 Then
                            check = False
                            Return check
                        End If

                    ElseIf xcode = O.GetValue("SC" & index & ".OUT.classtx") Then

                        xclasstyp = "SC"

                        If O.GetValue(xclasstyp & index & ".INP.calc") <> 2 Then
                            check = False
                            Return check
                        End If

                    End If

                End If

            Next
        Next

        Return check
    End Function


#End Region


End Class
