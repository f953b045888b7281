' Builds the in-memory list UTA of xSection objects from values read through InMaker and compares
' that list with a stored schema string. UploadMechanicComponentUTA clears UTA, adds one section
' per id listed in "UN1.se", then adds sections from "UN2.se" when a second flow exists, and sets
' the first and last flags along the way. Each section collects two-element {text, id} entries
' from its co, op/sc, sc and rt/ac lists. The method also fills shared state: criticalError,
' criticalErrorString, numbScElectricalPanel, doubleFlowUta and AllUtaElementsCalculated.
' IsChangeMechanicaParts reads UTA, so it gives a meaningful answer only after the upload has run.
Imports DrakeUI.Framework
Imports SaaUI

Partial Public Class MyMSR

    ''' <summary>
    ''' The result is UTA, ordered as flow 1 sections in "UN1.se" order, then the non-shared flow 2
    ''' sections in "UN2.se" order. Problems are reported through criticalError and
    ''' criticalErrorString, not by throwing. A later message overwrites an earlier one, so only the
    ''' last problem found is kept.
    ''' </summary>
    Sub UploadMechanicComponentUTA()

        'This sub upload the structure for every section. Each section is a new users object
        'Each object goes inside the cmpList variable. initialy cmpList is been filled
        'with section elements. Sub previous the begin to fill the cmpList, clears the variable
        Dim InMaker As airCalcMacroWrapper.CAclMkrHelper = O
        ' UTA is cleared first so that each run replaces the previous structure instead of
        ' appending to it. The first and last flags and the stored-schema comparison rely on UTA
        ' holding only this run's sections.
        UTA.Clear()

        ' The section list is a comma-separated string of ids; for example "3,5,7" produces three
        ' sections, added in that order.
        Dim seVal As String = (InMaker.GetValue("UN1.se")).ToString.Trim
        Dim vSe() As String = Split(seVal, ",")
        Dim flowDoubleString As String = String.Empty
        Dim flowDoublevSe() As String
        ' damperBypassNumber counts damper entries on OP lists that were relabelled from a
        ' matching AC bypass entry.
        Dim damperBypassNumber As Integer = 0
        ' countDamperBypass counts the other entries whose text contains "Bypass". If both
        ' counters are above zero at the end, the method raises a critical error.
        Dim countDamperBypass As Integer = 0
        For index = 0 To vSe.Length - 1

            ' Each id is converted to Integer and back to text to build the keys; for id 5 the
            ' keys are "SE5.OUT.classkz", "SE5.OUT.length" and so on.
            Dim numbSE As Integer = CType(vSe(index), Integer)
            Dim uhXsection As New xSection

            ' manageUnit.One marks the section as belonging to the first flow; sections from
            ' "UN2.se" get manageUnit.Two.
            uhXsection.UN = manageUnit.One
            uhXsection.name = InMaker.GetValue("SE" + numbSE.ToString + ".OUT.classkz").ToString.Trim
            uhXsection.numberSection = numbSE
            uhXsection.length = (InMaker.GetValue("SE" + numbSE.ToString + ".OUT.length")).ToString.Trim
            uhXsection.width = (InMaker.GetValue("SE" + numbSE.ToString + ".OUT.width")).ToString.Trim
            uhXsection.height = (InMaker.GetValue("SE" + numbSE.ToString + ".OUT.height")).ToString.Trim
            ' direction is the only field read through ExecuteString. The expression carries the
            ' flow number (1 here) and the section id.
            uhXsection.direction = (InMaker.ExecuteString("{MI:SEAIRDIR;1;" + numbSE.ToString + "}")).ToString.Trim
            uhXsection.initialPos = (InMaker.GetValue("SE" + numbSE.ToString + ".CAD.npoint")).ToString.Trim

            Dim seCo As String = (InMaker.GetValue("SE" + numbSE.ToString + ".co")).ToString.Trim
            ' Splitting an empty co value yields a single empty element, which the check below
            ' uses to detect an empty list.
            Dim coUhArray() As String = Split(seCo, ",")

            'If the component is connected to to uta, stores the kz, position and functional number

            If coUhArray(0) <> "" Then
                For coindex = 0 To coUhArray.Length - 1
                    ' Each component entry is {classkz, id}; a value of "?" means the lookup has
                    ' no result, and that component is skipped.
                    Dim x() As String = {(InMaker.GetValue("CO" + coUhArray(coindex) + ".OUT.classkz")).ToString.Trim, coUhArray(coindex)}
                    If x(0) <> "?" Then
                        uhXsection.Add(x)

                        'Check if on coil the air based HEX is connected

                        Dim ac As String = CStr(InMaker.GetValue("CO" + coUhArray(coindex) + ".ac"))
                        If ac <> "" Then
                            Dim acUhArray() As String = Split(ac, ",")
                            For acindex = 0 To acUhArray.Length - 1
                                Dim acUHI As Integer = CType(acUhArray(acindex), Integer)
                                If InMaker.GetValue("ac" + acUHI.ToString + ".OUT.textext") = "UVSTICK" Then
                                    Dim y() As String = {CType(InMaker.GetValue("ac" + acUHI.ToString + ".OUT.textext"), String), acUHI}
                                    uhXsection.Add(y)
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            'Check for the components on the Operating Point List

            Dim oper As String = (InMaker.GetValue("SE" + numbSE.ToString + ".op")).ToString.Trim
            ' OP ids are trimmed before conversion, so a list such as "4, 6" still produces keys
            ' "OP4" and "OP6".
            Dim operArray() As String = Split(oper, ",")
            'Loop for every OP                    op########

            If operArray(0) <> "" Then
                For operindex = 0 To operArray.Length - 1
                    Dim operUHI As Integer = CType(operArray(operindex).ToString.Trim, Integer)
                    Dim scOperList As String = (InMaker.GetValue("OP" + operUHI.ToString + ".sc")).ToString.Trim
                    If scOperList <> "" Then
                        'Loop for every SC         op######### sc #########
                        Dim scOperArray() As String = Split(scOperList, ",")

                        For scindex = 0 To scOperArray.Length - 1
                            Dim y() As String = {(InMaker.GetValue("SC" + scOperArray(scindex) + ".OUT.classtx")).ToString.Trim, scOperArray(scindex)}
                            If y(0) <> "?" Then
                                ' The special path applies only when the OP has a non-empty ac
                                ' value and the SC class text contains "amper". Otherwise the
                                ' entry is added as it is.
                                If InMaker.GetValue("OP" + operUHI.ToString + ".ac") <> "" And y(0).Contains("amper") Then

                                    'Check if it was the even for the bypass. Used to detect if the damper is connected on the OP list. 
                                    'If so on the UHClass.ac there will be the AC bypass list 
                                    Dim ac As String = (InMaker.GetValue("OP" + operUHI.ToString + ".ac")).ToString.Trim
                                    ' When ac has no comma it is treated as a single id, and the
                                    ' split runs only when a comma is present; "4,9" checks AC4
                                    ' and AC9.
                                    Dim acUhStr() As String = {ac}
                                    If ac.Contains(",") Then acUhStr = StringEx.Split(ac, ",", False)
                                    For acindex = 0 To acUhStr.Count - 1
                                        ' Each matching AC overwrites y(0), so the last match
                                        ' decides the label, and each match adds one to
                                        ' damperBypassNumber. If no AC matches, the original class
                                        ' text is kept and the entry is still added.
                                        Select Case InMaker.GetValue("AC" + acUhStr(acindex) + ".OUT.textext")
                                            Case "BYPASS2"
                                                y(0) = "Bypass-dampers ExtMan"
                                                damperBypassNumber += 1
                                            Case "BYPASS", "BYPASS3"
                                                y(0) = "Bypass-dampers ExtRip"
                                                damperBypassNumber += 1
                                        End Select
                                    Next

                                    ' Relabelled damper entries do not add to countDamperBypass,
                                    ' which keeps the two counters apart for the final check.
                                    uhXsection.Add(y)
                                ElseIf y(0) <> "?" Then
                                    uhXsection.Add(y)
                                    If y(0).Contains("Bypass") Then
                                        countDamperBypass += 1
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If

            'Check for the components directly on the branch       se.sc #########
            Dim scBranchList As String = (InMaker.GetValue("SE" + numbSE.ToString + ".sc")).ToString.Trim
            Dim scBranchArray() As String = Split(scBranchList, ",")
            If scBranchArray(0) <> "" Then
                'Loop for every SC
                For indexBr = 0 To scBranchArray.Length - 1
                    Dim sct() As String = {(InMaker.GetValue("SC" + scBranchArray(indexBr) + ".OUT.classtx")).ToString.Trim, scBranchArray(indexBr)}
                    If sct(0) <> "?" Then
                        ' An SC of class "FU" must name "ABB" or "INVT" as its manufacturer. Any
                        ' other name sets a language-specific message and criticalError, but the
                        ' entry is still added below.
                        If InMaker.GetValue("SC" + scBranchArray(indexBr) + ".OUT.classkz") = "FU" Then
                            Select Case CStr(InMaker.GetValue("SC" + scBranchArray(indexBr) + ".OUT.FAB.name"))
                                Case "ABB", "INVT"
                                Case Else
                                    Select Case SistemaAircalc.idLanguage
                                        Case LanguageSelection.Italiano
                                            criticalErrorString = "L'inverter selezionato non è gestito dalla regolazione. Scegliere ABB o INVT"
                                        Case LanguageSelection.French
                                            criticalErrorString = "Aucun variateur de fréquence sélectionné. Veuillez sélectionner ABB ou INVT s’il vous plait."
                                        Case Else
                                            criticalErrorString = "Please note the inverter drive selected is currently not managed. Please select ABB or INVT"
                                    End Select

                                    criticalError = True
                            End Select

                        ElseIf InMaker.GetValue("SC" + scBranchArray(indexBr) + ".OUT.classkz") = "ELP" Then
                            'Detect on witch section is placed the Electrical Panel
                            numbScElectricalPanel = CType(scBranchArray(indexBr), Integer)
                            uhXsection.ElectricalPanel = True
                        End If

                        ' Bypass entries found directly on the branch count toward
                        ' countDamperBypass, whatever their classkz is.
                        If sct(0).Contains("Bypass") Then
                            countDamperBypass += 1
                        End If
                        uhXsection.Add(sct)
                    End If
                Next
            End If

            'Check for air conditioner         se.rt #########
            Dim compList As String = (InMaker.GetValue("SE" + numbSE.ToString + ".rt")).ToString.Trim
            Dim compArray() As String = Split(compList, ",")
            If compArray(0) <> "" Then
                'Loop for every RT 
                For indexComp = 0 To compArray.Length - 1
                    ' The RT entry itself is never added. Only the AC entries listed under it
                    ' whose textext is not "?" are added, as {textext, AC id}.
                    Dim sct() As String = {(InMaker.GetValue("RT" + compArray(indexComp) + ".OUT.classtx")).ToString.Trim, compArray(indexComp)}
                    If sct(0) <> "?" Then
                        Dim acRtList As String = (InMaker.GetValue("RT" + (sct(1)) + ".ac")).ToString.Trim
                        Dim acRtArray() As String = Split(acRtList, ",")
                        For indexRt = 0 To acRtArray.Length - 1
                            Dim ty() As String = {(InMaker.GetValue("AC" + acRtArray(indexRt) + ".OUT.textext")).ToString.Trim, acRtArray(indexRt)}
                            If ty(0) <> "?" Then
                                uhXsection.Add(ty)
                            End If
                        Next
                    End If
                Next
            End If
            ' A section is added even when none of its lists contains any component.
            UTA.Add(uhXsection)
        Next
        ' The flags are set by position: because UTA was cleared and exactly one section was added
        ' per id, index vSe.Length - 1 is the last flow 1 section.
        UTA(0).firstSE = True
        UTA(vSe.Length - 1).lastSE = True


        'Handle the case of second flow. First components are those after the fan

        If InMaker.GetValue("UN2.se") <> "?" And InMaker.GetValue("UN2.se") <> "" Then
            doubleFlowUta = True
            flowDoubleString = InMaker.GetValue("UN2.se")
            flowDoublevSe = Split(flowDoubleString, ",")
            Dim fanSeConrelative As Integer = -1
            ' The loop finds the first flow 2 id that also appears in the flow 1 list, matching
            ' text exactly. For "UN1.se" = "1,2,3" and "UN2.se" = "7,3,8" the result is 1, so
            ' section 3 is not added twice and only 7 and 8 are built.
            For i = 0 To flowDoublevSe.Count - 1
                If (vSe.Contains(flowDoublevSe(i))) Then
                    fanSeConrelative = i
                    Exit For
                End If
            Next

            For index = 0 To flowDoublevSe.Length - 1
                If fanSeConrelative <> -1 AndAlso fanSeConrelative = index Then
                    Continue For
                End If

                Dim numbSE As Integer = CType(flowDoublevSe(index), Integer)
                Dim uhXsection As New xSection

                ' Flow 2 sections are tagged manageUnit.Two, and their direction expression uses
                ' flow number 2.
                uhXsection.UN = manageUnit.Two
                uhXsection.name = InMaker.GetValue("SE" + numbSE.ToString + ".OUT.classkz").ToString.Trim
                uhXsection.numberSection = numbSE
                uhXsection.length = (InMaker.GetValue("SE" + numbSE.ToString + ".OUT.length")).ToString.Trim
                uhXsection.width = (InMaker.GetValue("SE" + numbSE.ToString + ".OUT.width")).ToString.Trim
                uhXsection.height = (InMaker.GetValue("SE" + numbSE.ToString + ".OUT.height")).ToString.Trim
                uhXsection.direction = (InMaker.ExecuteString("{MI:SEAIRDIR;2;" + numbSE.ToString + "}")).ToString.Trim
                uhXsection.initialPos = (InMaker.GetValue("SE" + numbSE.ToString + ".CAD.npoint")).ToString.Trim


                'Check for the components directly on the branch
                'se.co #########

                Dim seCo As String = (InMaker.GetValue("SE" + numbSE.ToString + ".co")).ToString.Trim
                Dim coUhArray() As String = Split(seCo, ",")


                'If the component is connected to to uta, stores the kz, position and functional number

                If coUhArray(0) <> "" Then
                    For coindex = 0 To coUhArray.Length - 1
                        Dim x() As String = {(InMaker.GetValue("CO" + coUhArray(coindex) + ".OUT.classkz")).ToString.Trim, coUhArray(coindex)}
                        If x(0) <> "?" Then
                            ' Unlike flow 1, accepted components here are not followed by a search
                            ' of their AC list for "UVSTICK".
                            uhXsection.Add(x)
                        End If
                    Next
                End If

                'Check for the components on the Operating Point List
                Dim oper As String = (InMaker.GetValue("SE" + numbSE.ToString + ".op")).ToString.Trim
                Dim operArray() As String = Split(oper, ",")
                'Loop for every OP
                'op########

                If operArray(0) <> "" Then
                    For operindex = 0 To operArray.Length - 1
                        Dim operUHI As Integer = CType(operArray(operindex).ToString.Trim, Integer)
                        Dim scOperList As String = (InMaker.GetValue("OP" + operUHI.ToString + ".sc")).ToString.Trim
                        If scOperList <> "" Then
                            'Loop for every SC
                            'op######### sc #########
                            Dim scOperArray() As String = Split(scOperList, ",")

                            For scindex = 0 To scOperArray.Length - 1
                                Dim y() As String = {(InMaker.GetValue("SC" + scOperArray(scindex) + ".OUT.classtx")).ToString.Trim, scOperArray(scindex)}
                                If y(0) <> "?" Then
                                    If InMaker.GetValue("OP" + operUHI.ToString + ".ac") <> "" And y(0).Contains("amper") Then

                                        'Check if it was the even for the bypass. Used to detect if the damper is connected on the OP list. 
                                        'If so on the UHClass.ac there will be the AC bypass list 
                                        Dim ac As String = (InMaker.GetValue("OP" + operUHI.ToString + ".ac")).ToString.Trim
                                        Dim acUhStr() As String = {ac}
                                        If ac.Contains(",") Then acUhStr = StringEx.Split(ac, ",", False)
                                        For acindex = 0 To acUhStr.Count - 1
                                            Select Case InMaker.GetValue("AC" + acUhStr(acindex) + ".OUT.textext")
                                                Case "BYPASS2"
                                                    y(0) = "Bypass-dampers ExtMan"
                                                    damperBypassNumber += 1
                                                Case "BYPASS", "BYPASS3"
                                                    y(0) = "Bypass-dampers ExtRip"
                                                    damperBypassNumber += 1
                                            End Select
                                        Next

                                        uhXsection.Add(y)
                                    ElseIf y(0) <> "?" Then
                                        uhXsection.Add(y)
                                        If y(0).Contains("Bypass") Then
                                            countDamperBypass += 1
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

                'Check for the components directly on the branch       se.sc #########
                Dim scBranchList As String = (InMaker.GetValue("SE" + numbSE.ToString + ".sc")).ToString.Trim
                Dim scBranchArray() As String = Split(scBranchList, ",")
                If scBranchArray(0) <> "" Then
                    'Loop for every SC
                    For indexBr = 0 To scBranchArray.Length - 1
                        Dim sct() As String = {(InMaker.GetValue("SC" + scBranchArray(indexBr) + ".OUT.classtx")).ToString.Trim, scBranchArray(indexBr)}
                        If sct(0) <> "?" Then
                            ' In flow 2 an unsupported inverter also shows a message box, and the
                            ' stored message is always English, whatever the selected language.
                            If InMaker.GetValue("SC" + scBranchArray(indexBr) + ".OUT.classkz") = "FU" Then
                                Select Case CStr(InMaker.GetValue("SC" + scBranchArray(indexBr) + ".OUT.FAB.name"))
                                    Case "ABB", "INVT"
                                    Case Else
                                        MsgBox("Please note the inverter drive selected is currently not managed. Please select ABB or INVT")
                                        criticalError = True
                                        criticalErrorString = "Please note the inverter drive selected is currently not managed. Please select ABB or INVT"
                                End Select

                            ElseIf InMaker.GetValue("SC" + scBranchArray(indexBr) + ".OUT.classkz") = "ELP" Then
                                'Detect on witch section is placed the Electrical Panel
                                numbScElectricalPanel = CType(scBranchArray(indexBr), Integer)
                                uhXsection.ElectricalPanel = True
                            End If

                            If sct(0).Contains("Bypass") Then
                                countDamperBypass += 1
                            End If
                            uhXsection.Add(sct)
                        End If
                    Next
                End If

                Dim compList As String = (InMaker.GetValue("SE" + numbSE.ToString + ".rt")).ToString.Trim
                Dim compArray() As String = Split(compList, ",")
                If compArray(0) <> "" Then
                    'Loop for every RT 
                    For indexComp = 0 To compArray.Length - 1
                        Dim sct() As String = {(InMaker.GetValue("RT" + compArray(indexComp) + ".OUT.classtx")).ToString.Trim, compArray(indexComp)}
                        If sct(0) <> "?" Then
                            Dim acRtList As String = (InMaker.GetValue("RT" + (sct(1)) + ".ac")).ToString.Trim
                            Dim acRtArray() As String = Split(acRtList, ",")
                            For indexRt = 0 To acRtArray.Length - 1
                                Dim ty() As String = {(InMaker.GetValue("AC" + acRtArray(indexRt) + ".OUT.textext")).ToString.Trim, acRtArray(indexRt)}
                                If ty(0) <> "?" Then
                                    uhXsection.Add(ty)
                                End If
                            Next
                        End If
                    Next
                End If
                UTA.Add(uhXsection)
                ' Only the section at position 0 of "UN2.se" gets firstSE here. If position 0 is
                ' the shared section it is skipped, so no flow 2 section receives the flag.
                If index = 0 Then
                    UTA(UTA.Count - 1).firstSE = True
                End If

            Next

            'If the fan is present on the second flow, and there is only one branch
            'The  PTD and /or RT, are considered at the end of flow 2
            If Not fanSeConrelative = -1 And flowDoublevSe.Length = 1 Then
                ' ArrayList.Clone is a shallow copy, so the reversed list holds the same xSection
                ' objects. Setting lastSE on the first PTD, PTDF, RT or RTCF found from the end
                ' marks the section inside UTA itself.
                Dim reversedUTA As ArrayList = CType(UTA.Clone(), ArrayList)
                reversedUTA.Reverse()
                For Each uhObject As xSection In reversedUTA
                    Select Case uhObject.name
                        Case "PTD", "PTDF", "RT", "RTCF"
                            uhObject.lastSE = True
                            Exit For
                        Case Else

                    End Select
                Next
            End If



            ' The final section in UTA is always marked last. In the single-entry case this is the
            ' last flow 1 section, which already carries the flag, so two sections can end up
            ' flagged.
            UTA(UTA.Count - 1).lastSE = True
        Else
            'No UTA second flow in function of this UTA
        End If

        Dim bAllComponentsCalculated As Boolean = False

        ' AllComponentsCalculated is evaluated after UTA is fully built, and its result is copied
        ' straight into AllUtaElementsCalculated.
        bAllComponentsCalculated = AllComponentsCalculated()
        If (bAllComponentsCalculated = False) Then
            AllUtaElementsCalculated = False

        Else

            AllUtaElementsCalculated = True
        End If
        ' The combination is rejected only when both kinds of bypass occur. For example, one
        ' relabelled OP damper plus one branch "Bypass" entry sets criticalError with a
        ' language-specific message.
        If damperBypassNumber > 0 And countDamperBypass > 0 Then
            criticalError = True

            Select Case SistemaAircalc.idLanguage
                Case LanguageSelection.Italiano
                    criticalErrorString = "La serranda di bypass in questa posizione non è gestita. Cambiare la configurazione"
                Case LanguageSelection.French
                    criticalErrorString = "Cette position de registre de by-pass sélectionné n’est pas correcte. Changer la configuration."
                Case Else
                    criticalErrorString = "The current bypass damper selection is not currently managed. Please change the selection criteria"
            End Select
        End If


    End Sub

    ''' <summary>
    ''' Serialises UTA by appending ComponentAt of every component in every section, each followed
    ''' by "~". Two sections holding "A","B" and "C" give "A~B~C~". Section boundaries are not
    ''' encoded, so only the overall component sequence counts. Returns True when the stored
    ''' "GD.MSR.schema" value is empty or differs from that string.
    ''' </summary>
    Public Function IsChangeMechanicaParts() As Boolean

        Dim ret As Boolean = False

        'Check if the configuration was changed from the previous configuration
        Dim checkConfiguration As Boolean = False
        Dim dbValue As String = String.Empty
        Dim uiValue As String = String.Empty

        For index = 0 To UTA.Count - 1
            For subIndex = 0 To UTA(index).count - 1
                ' Because the "~" follows each component, the string ends with "~"; the stored
                ' value has to end the same way to compare equal.
                dbValue &= UTA(index).ComponentAt(subIndex) & "~"
            Next

        Next

        uiValue = CStr(O.GetValue("GD.MSR.schema"))

        ' A missing stored schema is treated as a change, so callers handle a first run the same
        ' way as an altered configuration.
        If uiValue = "" Then
            Return True
        End If

        ' The comparison is an exact, case-sensitive string match, so any difference in component
        ' order or text counts as a change.
        If dbValue <> uiValue Then

            ret = True
        End If

        Return ret

    End Function


End Class
