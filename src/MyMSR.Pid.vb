' Builds an XML description of an air-handling unit for a P&ID from the section list UTA, the PID
' section collection and values read or computed through O. GetPID first calls GetFloorFirstSE to
' find the floor (1 or 2) where the first section starts, and returns Nothing when that yields 0.
' It then adds GetNumberOrder and GetAirflowDirection for the supply and return units, followed by
' one element per PID section with its actuators. ControlSectionBeforeOrAfter and Exist2ndUM are
' separate checks over the same UTA list. GetFloorFirstSE reports missing data through MsgBox, so
' it can block on a dialog.
Imports SELLENIX.Ncr_ItemCeiling

Partial Public Class MyMSR
    ''' <summary>
    ''' return xml with instructions for PID
    ''' </summary>
    ''' <returns></returns>
    Public Function GetPID() As System.Xml.Linq.XDocument

        ' A result of 0 means no start floor could be determined, and no document is produced;
        ' callers must handle a Nothing result.
        Dim starterNode As Integer = GetFloorFirstSE()
        If starterNode = 0 Then
            Return Nothing
        End If

        Dim _xDoc As New System.Xml.Linq.XDocument
        _xDoc.Add(New System.Xml.Linq.XElement("UTA"))
        'add info PID
        Dim PIDInfo As New System.Xml.Linq.XElement("Info")
        PIDInfo.Add(New System.Xml.Linq.XElement("NumberOrder", GetNumberOrder))
        PIDInfo.Add(New System.Xml.Linq.XElement("Version", sVersion))
        PIDInfo.Add(New System.Xml.Linq.XElement("SEmandata", O.GetValue("UN1.se")))
        PIDInfo.Add(New System.Xml.Linq.XElement("SEripresa", O.GetValue("UN2.se")))
        PIDInfo.Add(New System.Xml.Linq.XElement("StartFloor", starterNode))
        PIDInfo.Add(New System.Xml.Linq.XElement("SupplyDirection", GetAirflowDirection))
        ' Passing True selects unit 2, so the return side can go through the double-flow fallback
        ' in GetAirflowDirection.
        PIDInfo.Add(New System.Xml.Linq.XElement("ReturnDirection", GetAirflowDirection(True)))
        PIDInfo.Add(New System.Xml.Linq.XElement("ListIO", myQE.GetIOList))
        _xDoc.Element("UTA").Add(PIDInfo)

        For Each section As SectionPID In PID
            Dim xsection As New System.Xml.Linq.XElement("section")
            xsection.Add(New System.Xml.Linq.XElement("UN", section.GetUN))
            xsection.Add(New System.Xml.Linq.XElement("NumberSE", section.GetNumberSE))
            xsection.Add(New System.Xml.Linq.XElement("TypeCO", section.GetTypeCO))
            xsection.Add(New System.Xml.Linq.XElement("AirDirection", section.GetAirDirection))
            xsection.Add(New System.Xml.Linq.XElement("Floor", section.GetFloor))
            xsection.Add(New System.Xml.Linq.XElement("NumbsCO", section.GetNumbsCO))

            For Each sectionActuator As Actuator In section.GetActuators
                Dim xActuator As New System.Xml.Linq.XElement("actuator")
                xActuator.Add(New System.Xml.Linq.XElement("Type", sectionActuator.ActuatorGetType))
                xActuator.Add(New System.Xml.Linq.XElement("number", sectionActuator.ActuatorGetNumber))
                xActuator.Add(New System.Xml.Linq.XElement("number2", sectionActuator.ActuatorGetNumber2))
                xActuator.Add(New System.Xml.Linq.XElement("positionOnCO", sectionActuator.ActuatorGetPositionOnCO))
                ' For these section types, Floor and UN come from the actuator itself; any other
                ' type copies them from the enclosing section.
                Select Case section.GetTypeCO
                    Case "PTD", "PTDF", "RT", "RTCF", "RTC"
                        xActuator.Add(New System.Xml.Linq.XElement("Floor", sectionActuator.ActuatorGetFloor))
                        xActuator.Add(New System.Xml.Linq.XElement("UN", sectionActuator.ActuatorGetUN))
                    Case Else
                        xActuator.Add(New System.Xml.Linq.XElement("Floor", section.GetFloor))
                        xActuator.Add(New System.Xml.Linq.XElement("UN", section.GetUN))
                End Select
                xActuator.Add(New System.Xml.Linq.XElement("listIO", sectionActuator.ActuatorGetListIO))
                xsection.Add(xActuator)
            Next

            _xDoc.Element("UTA").Add(xsection)

        Next

        Return _xDoc

    End Function

    ''' <summary>
    ''' Returns 1 or 2 for the floor where the first section starts, or 0 when it cannot be decided.
    ''' </summary>
    Public Function GetFloorFirstSE() As Integer 'centimetri, sempre in coordinate verticali, il max sotto zero

        GetFloorFirstSE = 0
        ' indexToUse picks which comma-separated coordinate of initialPos is compared: the third
        ' by default, the second when fmode is 4.
        Dim indexToUse As Integer = 2
        If O.GetValue("GD.DES.fmode") = 4 Then indexToUse = 1
        Dim AHfirstHeight As Integer = O.GetValue("UN1.height")
        If doubleFlowUta = True Then
            Dim height As Integer = O.GetValue("UN2.height")
            AHfirstHeight = Math.Min(AHfirstHeight, height)

        End If
        ' The threshold is half the lower unit height. For example, UN1 180 and UN2 160 in a
        ' double-flow unit give 80, so a first section whose chosen coordinate is 30 lands on
        ' floor 1 and one at 90 on floor 2. Assigning the halved value to an Integer rounds it.
        AHfirstHeight = AHfirstHeight / 2
        Dim fxsection As xSection = UTA.Item(0)
        ' Only a first section that belongs to unit one and is flagged firstSE is evaluated;
        ' otherwise the result stays 0.
        If fxsection.UN = manageUnit.One And fxsection.firstSE = True Then 'primo è la sezione vecchia
            Select Case fxsection.name
                Case "PTD", "PTDF"

                    Dim mAirfilter As String = O.ExecuteString("{MI:COLFIELD;SE" & fxsection.numberSection & ".OP;OUT.airtyp;1;OUT.classkz}")

                    ' An empty or "?" filter class ends the function with 0 after the message,
                    ' which makes GetPID return Nothing.
                    If Not (mAirfilter = "" Or mAirfilter = "?") Then
                        Select Case mAirfilter
                            Case "F", "I"
                                GetFloorFirstSE = 1
                            Case "H", "K"
                                GetFloorFirstSE = 2
                            Case Else
                                ' When the class is neither F/I nor H/K, the pos1 field decides:
                                ' "1" gives 2, "2" gives 1, and anything else leaves 0.
                                mAirfilter = O.ExecuteString("{MI:COLFIELD;SE" & fxsection.numberSection & ".CO;OUT.classkz;CPT;CAD.pos1}")
                                Select Case mAirfilter
                                    Case "1"
                                        GetFloorFirstSE = 2
                                    Case "2"
                                        GetFloorFirstSE = 1
                                End Select

                        End Select
                    Else
                        MsgBox("APERTURA ODA NECESSARIA SUL RECUPERATORE PER DETERMINARE INGRESSO ARIA")
                        Exit Function
                    End If

                Case "RT", "RTCF"
                    If UTA.Count > 1 Then
                        ' The section after this one is measured instead of the first. If it
                        ' belongs to unit two, a message is shown but the comparison still runs.
                        fxsection = UTA.Item(1)
                        If fxsection.UN = manageUnit.Two Then
                            MsgBox("NESSUNA SEZIONE di mandata dopo il recuperatore --> ERRORE")
                        End If
                        If Strings.Split(fxsection.initialPos, ",")(indexToUse) < AHfirstHeight Then
                            GetFloorFirstSE = 1
                        Else

                            GetFloorFirstSE = 2
                        End If
                    Else
                        MsgBox("Numero sezioni non sufficienti per il PID")
                    End If
                Case "M2K"

                    ' minAH starts at 0, so it only drops below zero if some unit-two section has
                    ' a negative coordinate; any such section puts the start on floor 2.
                    Dim minAH As Integer = 0
                    For Each psection As xSection In UTA
                        If psection.UN = manageUnit.Two Then
                            If Strings.Split(psection.initialPos, ",")(indexToUse) < minAH Then
                                minAH = Strings.Split(psection.initialPos, ",")(indexToUse)
                            End If
                        End If
                    Next
                    If minAH < 0 Then
                        GetFloorFirstSE = 2
                    Else
                        GetFloorFirstSE = 1
                    End If

                Case Else
                    If Strings.Split(fxsection.initialPos, ",")(indexToUse) < AHfirstHeight Then
                        GetFloorFirstSE = 1
                    Else

                        GetFloorFirstSE = 2
                    End If
            End Select

        Else
            MsgBox("Punto di inizio non trovato")
        End If

    End Function
    ''' <summary>
    ''' _ripresa: optional False, default return airflow direction for supply in uta
    ''' </summary>
    ''' <param name="_ripresa"></param>
    ''' <returns></returns>
    Public Function GetAirflowDirection(Optional _ripresa As Boolean = False) As Integer
        ' Stays 0 if no section of the requested unit is found.
        Dim airflowdirection As Integer = 0
        Dim mUN As Integer = 1
        If _ripresa = True Then mUN = 2
        For Each psection As xSection In UTA
            If psection.UN = mUN Then
                ' The trimmed command result is converted to Integer on assignment.
                airflowdirection = O.ExecuteString("{MI:SEAIRDIR;" & mUN & ";" & psection.numberSection & "}").ToString.Trim
                Exit For
            End If
        Next
        'special case
        If doubleFlowUta = True And airflowdirection = 0 And mUN = 2 Then
            Dim frsection As xSection = UTA.Item(0)
            If frsection.firstSE Then
                Select Case frsection.name
                    Case "PTD", "PTDF", "RT", "RTCF"
                        Dim AirfilterAria1 As String = O.ExecuteString("{MI:COLFIELD;SE" & frsection.numberSection & ".OP;OUT.airtyp;1;OUT.classkz}")
                        Dim AirfilterAria2 As String = O.ExecuteString("{MI:COLFIELD;SE" & frsection.numberSection & ".OP;OUT.airtyp;4;OUT.classkz}")
                        Dim secondUNdirection As Integer = O.ExecuteString("{MI:SEAIRDIR;" & frsection.UN & ";" & frsection.numberSection & "}").ToString.Trim
                        If (AirfilterAria1 = "F" And AirfilterAria2 = "H") Or (AirfilterAria1 = "H" And AirfilterAria2 = "F") Then airflowdirection = secondUNdirection
                        If (AirfilterAria1 = "I" And AirfilterAria2 = "K") Or (AirfilterAria1 = "K" And AirfilterAria2 = "I") Then airflowdirection = secondUNdirection
                        ' Otherwise the opposite direction is used: 1 becomes 2, and any other
                        ' value, including 0, becomes 1.
                        If airflowdirection = 0 Then
                            If secondUNdirection = 1 Then
                                airflowdirection = 2
                            Else
                                airflowdirection = 1
                            End If
                        End If
                End Select
            End If

        End If
        Return airflowdirection
    End Function
    ''' <summary>
    ''' Returns True when the given section sits next to a recuperator-type section. For unit one
    ''' this is the preceding entry in UTA; for unit two it is the following entry in the UN2.se
    ''' list.
    ''' </summary>
    Public Function ControlSectionBeforeOrAfter(_psection As xSection) As Boolean
        ControlSectionBeforeOrAfter = False
        For i = 0 To UTA.Count - 1
            If _psection.numberSection = UTA(i).numberSection Then
                If _psection.UN = manageUnit.One Then
                    'bisogna verificare se la precedente è una sezione particolare
                    If i - 1 >= 0 Then
                        Select Case UTA(i - 1).name
                            Case "PTD", "PTDF", "RT", "RTC", "RTCF"
                                ControlSectionBeforeOrAfter = True
                                ' This Exit For leaves the outer loop over UTA.
                                Exit For
                        End Select
                    End If
                Else
                    ' Unit two's order is taken from the UN2.se list rather than from UTA, and the
                    ' next section's type is read from its OUT.classkz field.
                    Dim numberSE2 As String() = Split(O.GetValue("UN2.se"), ",")
                    For j = 0 To numberSE2.Count - 1
                        If _psection.numberSection = numberSE2(j) Then
                            If j + 1 < numberSE2.Count Then
                                Dim namesesuccessiva As Object = O.GetValue("SE" & numberSE2(j + 1) & ".OUT.classkz")
                                Select Case namesesuccessiva
                                    Case "PTD", "PTDF", "RT", "RTC", "RTCF"
                                        ControlSectionBeforeOrAfter = True
                                        ' This Exit For only leaves the inner loop over numberSE2.
                                        ' The outer loop goes on, but the result can only be set
                                        ' to True, never reset.
                                        Exit For
                                End Select
                            End If
                        End If
                    Next
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' True only with exactly two "UM" sections; one, three or more give False.
    ''' </summary>
    Public Function Exist2ndUM() As Boolean
        Exist2ndUM = False
        Dim count As Integer = 0
        For Each psection As xSection In UTA
            If psection.name = "UM" Then
                count += 1
            End If
        Next

        If count = 2 Then Exist2ndUM = True
    End Function
    ''' <summary>
    ''' Extracts a 7-character order number starting at "83" or "85" from the project id, and falls
    ''' back to the position id.
    ''' </summary>
    Public Function GetNumberOrder() As String
        GetNumberOrder = String.Empty
        Dim commessa As String = O.GetValue("HDR.PRO.oid").ToString.Trim
        Dim ciclocommessa As Integer = 0
        Do
            ' "83" is checked first, so it wins even if "85" appears earlier in the string. The
            ' match needs at least 7 characters from its start: "AB8312345XY" gives "8312345",
            ' while a shorter tail leaves the string unchanged.
            If commessa.Contains("83") Then
                Dim casella As String = commessa.IndexOf("83")
                If commessa <> "" And commessa.Length >= 5 And casella > -1 Then
                    If commessa.Length - casella > 6 Then
                        commessa = commessa.Substring(casella, 7)
                    Else
                    End If
                End If
            ElseIf commessa.Contains("85") Then
                Dim casella As String = commessa.IndexOf("85")
                If commessa <> "" And commessa.Length >= 5 And casella > -1 Then
                    If commessa.Length - casella > 6 Then
                        commessa = commessa.Substring(casella, 7)
                    Else
                    End If
                End If
            Else
                ' A value with neither prefix is cleared.
                commessa = ""
            End If

            ' After a failed first pass the position id replaces the value, and the second pass
            ' applies the same extraction. A value already extracted is unchanged by the second
            ' pass, since it starts with its prefix and is exactly 7 characters long.
            If commessa = "" And ciclocommessa = 0 Then
                commessa = O.GetValue("HDR.POS.posid")
            End If
            ciclocommessa += 1
        Loop While ciclocommessa < 2

        ' Asterisks become spaces; an empty result returns String.Empty.
        If commessa.Contains("*") Then
            commessa = commessa.Replace("*", " ")
        End If

        If commessa <> "" Then GetNumberOrder = commessa

    End Function

End Class
