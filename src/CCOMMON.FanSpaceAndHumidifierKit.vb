' Holds two rule routines of the shared class that read their inputs from the argument object's
' items and from values fetched through O.GetValue. CheckFanSpaceVF turns fourteen numeric items
' into minimum lengths for the two sides of the unit. It returns "YES" only if both measured
' lengths exceed every limit and a final plant check passes. makeCodeCondair splits the product
' name into producer and distributor codes and builds a pipe-separated kit list whose rows read
' code;description;quantity;0. The two functions share no state and can be called in any order.
Imports DrakeUI.Framework

Partial Friend Class CCOMMON

    '++----------------------------------------------------------------------------++
    Public Function CheckFanSpaceVF(ByVal oArg As Object) As String
        '++-----------------------------------------------------++

        oArg.Command = "/OK /END"

        ' Items 1 to 14 are read through Val, so a missing or non-numeric item becomes 0; dLcl is
        ' an Integer, so its value is rounded when assigned.
        Dim hCst As Double
        Dim lfan As Double
        Dim dLcl As Integer
        Dim kfan As Double
        Dim sfanBetweenHot As Double
        Dim sfanBetweenCold As Double
        Dim dfan As Double

        Dim Fan2_Shell As Double
        Dim Fan2_Wall As Double
        Dim tipoFan As Double
        Dim Fan1_Fan2 As Double
        Dim Wall_Fan1 As Double
        Dim Shell_Wall As Double
        Dim Wall_Wall As Double

        hCst = Val(oArg.Item(1))
        lfan = Val(oArg.Item(2))
        dLcl = Val(oArg.Item(3))
        kfan = Val(oArg.Item(4))
        sfanBetweenHot = Val(oArg.Item(5))
        sfanBetweenCold = Val(oArg.Item(6))
        dfan = Val(oArg.Item(7))

        Fan2_Shell = Val(oArg.Item(8))
        Fan2_Wall = Val(oArg.Item(9))
        tipoFan = Val(oArg.Item(10))
        Fan1_Fan2 = Val(oArg.Item(11))
        Wall_Fan1 = Val(oArg.Item(12))
        Shell_Wall = Val(oArg.Item(13))
        Wall_Wall = Val(oArg.Item(14))

        Dim SpaceMinBetweenCold As Double
        Dim SpaceMinBetweenHot As Double
        Dim SpaceMin As Double
        Dim CO2SpaceSpecial3 As Double
        Dim CO2SpaceSpecial4 As Double

        Dim Sfanfirst As Double

        Dim tot_Limit As Double

        Dim fabid As Integer
        Dim pmode As Integer
        Dim prodLine As String
        Dim check As String

        ' check starts as "YES" and each test can only turn it to "NO"; every test after the first
        ' runs only while check is still "YES", so the first failing limit decides.
        check = "YES"

        fabid = Me.O.GetValue("SE.CO1.INP.fabid")
        pmode = Me.O.GetValue("SE.CO1.INP.pmode")
        prodLine = Me.O.GetValue("hdr.usr.usrkz")

        ' fabid picks the spacing factors: 25 uses 0.2, 9 and 231 use 0.25, and all others use
        ' 0.35 and 0.3 with SpaceMin 0.7; the two CO2 constants are 50 and 30 in every case.
        Select Case fabid
            Case 25
                SpaceMinBetweenCold = 0.2
                SpaceMinBetweenHot = 0.2
                SpaceMin = 0.4
                CO2SpaceSpecial3 = 50
                CO2SpaceSpecial4 = 30

            Case 9, 231
                SpaceMinBetweenCold = 0.25
                SpaceMinBetweenHot = 0.25
                SpaceMin = 0.4
                CO2SpaceSpecial3 = 50
                CO2SpaceSpecial4 = 30

            Case Else
                SpaceMinBetweenCold = 0.35
                SpaceMinBetweenHot = 0.3
                SpaceMin = 0.7
                CO2SpaceSpecial3 = 50
                CO2SpaceSpecial4 = 30
        End Select

        ' The end clearance is 30 unless lfan is exactly 410, in which case it is 4.
        Sfanfirst = CO2SpaceSpecial4

        If lfan = 410 Then
            Sfanfirst = 4
        End If

        ' A tipoFan of 0 takes the first branch and any other value takes the second; the branches
        ' differ only in the second limit on lfan.
        If tipoFan = 0 Then  'Se ventole Upflow

            Dim tot_Upflow As Double
            Dim tot_Upflow_mezzo As Double
            Dim tot_Upflow_mezzo_wall As Double

            Dim p_base As Double
            Dim p_side As Double
            Dim pay As Double

            tot_Upflow = Shell_Wall + Wall_Fan1 + Fan2_Shell
            tot_Upflow_mezzo = Shell_Wall + Wall_Fan1 + Fan1_Fan2 + dfan / 2
            tot_Upflow_mezzo_wall = Shell_Wall + Wall_Fan1 + Fan1_Fan2 + sfanBetweenHot / 2
            ' p_base is the per-fan width used by the upflow end test: Shell_Wall plus Wall_Fan1
            ' plus Fan2_Shell.
            p_base = tot_Upflow

            p_side = Fan2_Shell

            pay = sfanBetweenHot

            'Lato SX
            tot_Limit = (pay * SpaceMinBetweenHot * 2) + (pay * kfan) + (pay * SpaceMin * (kfan - 1))
            ' Example for the default plant with pay 100 and kfan 2: 100*0.3*2 + 100*2 + 100*0.7*1
            ' = 330, so lfan must be above 330.
            If lfan <= tot_Limit Then
                check = "NO"
            End If

            ' Example with Sfanfirst 30, p_base 100 and kfan 2: 30 + 200 + 50*1 = 280, so lfan
            ' must be above 280.
            tot_Limit = Sfanfirst + (p_base * kfan) + (CO2SpaceSpecial3 * (kfan - 1))
            If check = "YES" Then
                If lfan <= tot_Limit Then
                    check = "NO"
                End If
            End If

            'Lato DX
            tot_Limit = (sfanBetweenCold * SpaceMinBetweenCold * 2) + (sfanBetweenCold * dLcl) + (sfanBetweenCold * SpaceMin * (dLcl - 1))
            If check = "YES" Then
                ' The right side tests hCst against dLcl rows at the sfanBetweenCold pitch; for
                ' the default plant with pitch 100 and dLcl 3: 70 + 300 + 140 = 510.
                If hCst <= tot_Limit Then
                    check = "NO"
                End If
            End If

            ' Example with p_side 100 and dLcl 3: 2*30 + 300 + 50*2 = 460, so hCst must be above
            ' 460.
            tot_Limit = 2 * CO2SpaceSpecial4 + p_side * dLcl + CO2SpaceSpecial3 * (dLcl - 1)
            If check = "YES" Then
                If hCst <= tot_Limit Then
                    check = "NO"
                End If
            End If

        Else 'Se ventole non Upflow

            Dim p_side As Double
            Dim pay As Double

            p_side = Fan2_Shell

            pay = sfanBetweenHot

            'Lato SX
            tot_Limit = (pay * SpaceMinBetweenHot * 2) + (pay * kfan) + (pay * SpaceMin * (kfan - 1))
            If lfan <= tot_Limit Then
                check = "NO"
            End If

            ' Unlike the upflow branch, this limit counts Sfanfirst at both ends and uses p_side
            ' rather than p_base per fan.
            tot_Limit = 2 * Sfanfirst + p_side * kfan + CO2SpaceSpecial3 * (kfan - 1)
            If check = "YES" Then
                If lfan <= tot_Limit Then
                    check = "NO"
                End If
            End If

            'Lato DX
            tot_Limit = (sfanBetweenCold * SpaceMinBetweenCold * 2) + (sfanBetweenCold * dLcl) + (sfanBetweenCold * SpaceMin * (dLcl - 1))
            If check = "YES" Then
                If hCst <= tot_Limit Then
                    check = "NO"
                End If
            End If

            tot_Limit = 2 * CO2SpaceSpecial4 + p_side * dLcl + CO2SpaceSpecial3 * (dLcl - 1)
            If check = "YES" Then
                If hCst <= tot_Limit Then
                    check = "NO"
                End If
            End If
        End If

        ''campo non popolato in produzione - verifica se in sviluppo o produzione
        If fabid = 9 And tipoFan = 1 And pmode = 1 And dLcl * kfan > 1 Then
            ' Applies only when fabid is 9, tipoFan is 1, pmode is 1 and dLcl times kfan is above
            ' 1. The result is forced to "NO" unless IsProduzione returns true or the user code is
            ' one of the three listed lines; otherwise the earlier result stands.
            If IsProduzione(oArg) Or prodLine = "USRA1" Or prodLine = "USRB6" Or prodLine = "USRC1" Then
            Else
                check = "NO"
            End If
        End If

        Return check

    End Function


    Public Function makeCodeCondair(ByVal oArg As Object) As String
        '++-----------------------------------------------------++
        Dim kLcl As String = String.Empty

        Dim namProd As String = Me.O.GetValue("CO.OUT.name")

        Dim qta As Integer = Me.O.GetValue("CO.OUT.lzqta")
        Dim capt As Integer = Me.O.GetValue("CO.OUT.capt")

        Dim rackProduttore As String = String.Empty
        Dim rackDistributore As String = String.Empty
        Dim tuboBobina As String = String.Empty
        Dim trasfEL As String = String.Empty
        Dim coCode As String = String.Empty
        Dim tipoRACK As String = String.Empty

        Dim elprodQta As Integer = 0
        Dim elDistQta As Integer = 0
        Dim trasfQta As Integer = 0

        ' ListID looks up CONDAIRRAC in OUT.textext of the CO.AC list; a positive result adds the
        ' rack support row at the end.
        Dim k As Integer = Me.O.ListID("CO.AC", "OUT.textext", "CONDAIRRAC")

        Dim bIsCo2 As Boolean = False


        ' bIsCo2 is set true before any test, so the -OC renaming and the steam tube row are
        ' produced on every call.
        bIsCo2 = True

        Dim bHasCo2 As Boolean = False

        If k > 0 Then
            bHasCo2 = True
        End If

        'cod condair
        rackProduttore = StringEx.Split(namProd, "+", False)(0)
        rackDistributore = StringEx.Split(namProd, "+", False)(1)

        If rackProduttore.Contains("(") Then
            rackProduttore = StringEx.Split(rackProduttore, "(", False)(0)
        End If

        ' The first two characters are the type code and the rest is converted to Integer, so it
        ' must be numeric. For example, "EL20" gives "EL" and 20.
        coCode = rackProduttore.Substring(0, 2)
        elprodQta = rackProduttore.Substring(2)
        elDistQta = elprodQta

        If bIsCo2 Then
            ' Continuing the example, the producer becomes "EL-OC20" and coCode becomes "EL-OC",
            ' which the rack selection below matches.
            rackProduttore = coCode + "-OC" + elprodQta.ToString
            coCode = coCode + "-OC"
        End If

        ' Each row is code;description;quantity;0 and rows are joined by "|". The producer row
        ' always has quantity 1 and the distributor row has the lzqta quantity.
        kLcl = kLcl + rackProduttore + ";Produttore " + coCode + ";" + CStr(1) + ";0"
        kLcl = kLcl + "|" + rackDistributore + ";Distributore DV;" + CStr(qta) + ";0"

        If bIsCo2 Then
            ' The third and fourth characters of the distributor code choose the steam tube; for
            ' instance "21" gives DS22. Any other value leaves tuboBobina empty, but the row is
            ' still added with quantity qta times 4.
            Select Case rackDistributore.Substring(2, 2)
                Case 21
                    tuboBobina = "DS22"
                Case 61
                    tuboBobina = "DS60"
                Case 81
                    tuboBobina = "DS80"
                Case Else
            End Select
            kLcl = kLcl + "|" + tuboBobina + ";Tubo Vapore TPV;" + CStr(qta * 4) + ";0"
        End If

        ' The condensate tube row is always added, with four per unit.
        kLcl = kLcl + "|KS-10;Tubo Condensa EPDM;" + CStr(qta * 4) + ";0"

        If bIsCo2 = False Then
            Select Case capt
                Case Is < 20
                    trasfEL = "TR-S"
                    trasfQta = 1
                Case Is < 105
                    trasfEL = "TR-M"
                    trasfQta = 1
                Case Else
                    trasfEL = "TR-M"
                    trasfQta = 2
            End Select
            kLcl = kLcl + "|" + trasfEL + ";Trasformatore TR;" + CStr(trasfQta) + ";0"
            kLcl = kLcl + "|RFI-4;Scheda Relè RFI;" + CStr(1) + ";0"
        End If

        ' For EL-OC, a quantity of 20 gives RACK-EL-M, since it is at least 15 and below 45; for
        ' RS-OC the split is at 40.
        If bHasCo2 Then
            If coCode = "EL-OC" Then
                tipoRACK = "RACK-"
                Select Case elDistQta
                    Case Is < 15
                        tipoRACK = tipoRACK + "EL-S"
                    Case Is < 45
                        tipoRACK = tipoRACK + "EL-M"
                    Case Else
                        tipoRACK = tipoRACK + "EL-L"
                End Select
            ElseIf coCode = "RS-OC" Then
                tipoRACK = "RACK-"
                Select Case elDistQta
                    Case Is < 40
                        tipoRACK = tipoRACK + "RS-M"
                    Case Else
                        tipoRACK = tipoRACK + "RS-L"
                End Select
            End If

            ' When coCode matches neither type, tipoRACK stays empty but this row is still
            ' appended.
            kLcl = kLcl + "|" + tipoRACK + ";Supporto Prod Esterno " + tipoRACK + ";" + CStr(1) + ";0"

        End If

        ' The list begins with the producer row and has no trailing separator.
        Return kLcl

    End Function


End Class
