' These functions work out a price or a weight for door fittings, a heater bar assembly and a
' hood. They read dimension and option values, look up catalogue articles, and add up
' quantity-times-unit amounts. Every function sets oArg.Command to "/OK" on each exit and returns
' the total as a string. As soon as any article lookup reports False, the function returns an
' empty string and drops the partial sum. EEHEATER and HOODPRICE branch on oArg.Item(1): one
' branch sums prices rounded to two decimals, the other sums kilograms rounded to whole numbers.
Partial Friend Class CCOMMON


    Public Function DOORPRICE(oArg) As Object

        Dim iResult As Object = ""
        ' RevID picks the component set below: 1 and 2 have their own branches, and any other
        ' value falls to the Else branch.
        Dim iDOORREV = O.GetValue("RT.OUT.RevID")   '1=vetro 2=alluminio 3=mdf
        Dim iDorHeight = O.GetValue("RT.OUT.Height")
        Dim iDorWidth = O.GetValue("RT.OUT.Width")
        Dim iCateg = O.GetValue("GD.CT.ID")     '1=EG  2=Famiglia  3=Occhio
        iCateg = 1  '------- provvisorio

        ' A Presspos result of 1 fixes two profile pieces; any other result lets the internal
        ' height decide.
        Dim iPresp = O.Execute("Presspos", "")
        ' The raw heights are divided by 1000, so a raw 1600 becomes 1.6, which reaches the 1.55
        ' threshold below.
        Dim iElmH = O.GetValue("SE.OUT.IntHeight") / 1000
        Dim iElmW = O.GetValue("SE.OUT.IntWidth") / 1000

        Dim cKlemmE = "KLEMMSCHR SET"
        Dim cCerE = "SCHARNIER DG"
        Dim cMaiE = "HEBEL DG"
        Dim cMaiV = "HEBEL DG VERSP"
        Dim cMenE = "BUEGELGRIFF 117"
        Dim cGuaE = "DG-ZUB DICHT TUE"
        Dim cProE = "PROFIL 155"

        ' Counts stay zero unless a branch sets them, and a zero count skips its article lookup
        ' entirely, so an absent article can only fail the call when its count is used.
        Dim iNumPrsp = 0
        Dim iKlemM = 0

        Dim iNumHgs As Object = 0
        Dim iNumMan As Object = 0
        Dim iNumKpp As Object = 0
        Dim iNumLam As Object = 0

        '-------setto il numero i componenti
        If (iDOORREV = 2) Then
            'kd-gruppe 1 x super aluplan hebelsocke che ha 2 hebel innesti rapidi 
            iNumKpp = O.GetValue("RT.OUT.stpqta")
            ' For RevID 2 the stpqta quantity drives the KLEMMSCHR count, with one BUEGELGRIFF and
            ' no HEBEL articles.
            iNumMan = O.GetValue("RT.OUT.hngqta")
            iNumHgs = 0
            iNumLam = 1
        ElseIf (iDOORREV = 1) Then
            ' For RevID 1 the stpqta quantity goes to the lever articles instead, and no handle or
            ' clamp set is priced.
            iNumHgs = O.GetValue("RT.OUT.stpqta")
            iNumMan = O.GetValue("RT.OUT.hngqta")
            iNumLam = 0
            iNumKpp = 0
        Else
            'legno tutto quello che non e' ALLUMINIO
            'kd-gruppe 1 x super aluplan hebelsocke che ha 2 hebel innesti rapidi 
            iNumKpp = O.GetValue("RT.OUT.stpqta") * 2
            ' Any other RevID doubles stpqta for clamp sets, so stpqta 3 gives 6, with two handles
            ' and no hinges.
            iNumMan = 0
            iNumLam = 2
            iNumHgs = 0
        End If

        If iPresp = 1 Then
            'Ralla per battente doppio sui LEGNO
            iNumPrsp = 2
        Else
            ' The boundary is inclusive: exactly 1.55 gets one profile piece, and anything below
            ' gets none.
            If iElmH >= 1.55 Then
                iNumPrsp = 1
            Else
                'Spessore Vetro 3,8 > 155 mq
                iKlemM = 1
            End If
        End If

        '---------------------------------------
        Dim iPrzKit As Double = 0
        Dim iPrzTot As Double = 0

        ' The VERSP lever is priced once. With more than one lever, the plain HEBEL DG price is
        ' added for the whole count, so 3 levers cost VERSP + 3 x DG.
        If iNumHgs <> 0 Then
            ' On a failed lookup Command is still "/OK", so the caller can tell failure only by
            ' the empty result.
            If O.GetPrice(cMaiV, iPrzKit) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iPrzTot += iPrzKit
            If iNumHgs > 1 Then
                If O.GetPrice(cMaiE, iPrzKit) = False Then
                    iResult = ""
                    oArg.Command = "/OK"
                    Return iResult
                End If
                iPrzTot += iPrzKit * iNumHgs
            End If
        End If

        If iNumMan <> 0 Then
            If O.GetPrice(cCerE, iPrzKit) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iPrzTot += iPrzKit * iNumMan
        End If

        If iNumLam <> 0 Then
            If O.GetPrice(cMenE, iPrzKit) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iPrzTot += iPrzKit * iNumLam
        End If

        If iNumKpp <> 0 Then
            If O.GetPrice(cKlemmE, iPrzKit) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iPrzTot += iPrzKit * iNumKpp
        End If

        '-----------------------------------------------------------
        '-----------------------------------------------------------

        If iDOORREV = 1 Or iDOORREV = 2 Then
            ' The seal is priced only for RevID 1 or 2, per (width + height) / 1000; a 900 by 2000
            ' door adds 2.9 times the unit price.
            If O.GetPrice(cGuaE, iPrzKit) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            'il prezzo/mq e' moltiplicato per la luce passaggio
            iPrzTot += iPrzKit * (iDorWidth + iDorHeight) / 1000
        End If

        '-------------------------------------
        If iNumPrsp <> 0 Then
            If O.GetPrice(cProE, iPrzKit) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            ' Profile cost scales with the piece count and the internal height after division by
            ' 1000, times the fixed factors 0.155 and 2.98.
            iPrzTot += iPrzKit * iNumPrsp * iElmH * 0.155 * 2.98
        End If

        '--------------------------------------
        iResult = O.ToStr(iPrzTot)
        oArg.Command = "/OK"
        Return iResult

    End Function

    Public Function EEHEATER(oArg) As Object

        Dim iResult As Object
        ' Fix truncates toward zero: SLenTot 2.5 with SLen 800 gives 3.125, so 3 bars are counted.
        Dim iCOUNTTOT As Object = Fix(O.GetValue("CO.OUT.SLenTot") * 1000 / O.GetValue("CO.OUT.SLen"))
        Dim iLength As Object = O.GetValue("CO.OUT.SLen")

        Dim iMtr As Double
        Dim iBARNAME = O.GetValue("CO.OUT.Name")
        Dim iDsp As Object
        ' When the second character of the bar name is "x", the first character, passed through
        ' xVal, multiplies three sheet weights; "2x..." gives 2, and any other name gives 1.
        If Mid$(iBARNAME, 2, 1) = "x" Then
            iDsp = xVal(Left$(iBARNAME, 1))
        Else
            iDsp = 1
        End If
        Dim iIntWidth = O.GetValue("SE.OUT.IntWidth")
        Dim iIntHeight = O.GetValue("SE.OUT.IntHeight")
        Dim icWidth = O.GetValue("CO.CAD.Width")
        Dim icHeight = O.GetValue("CO.CAD.Height")
        Dim icDepth = O.GetValue("CO.CAD.Depth")
        Dim iMatID = O.GetValue("CO.INP.MatID2")
        Dim dWall As Double = 1.5

        ' The first three weight terms use the CAD dimensions, MatID2 at wall 1.5 and iDsp. The
        ' fourth uses the internal width, i_MATID() at 1.1 and no iDsp. Each term is doubled.
        Dim iKgSoffIn = (icDepth + 120) / 1000 * icHeight / 1000 * i_MATKG(iMatID, dWall) * 2 * iDsp
        Dim iKgSoff = (icDepth + 120) / 1000 * icWidth / 1000 * i_MATKG(iMatID, dWall) * 2 * iDsp
        Dim iKgSopL = (icDepth + 100) / 1000 * icHeight / 1000 * i_MATKG(iMatID, dWall) * 2 * iDsp
        Dim iKgSopH = (icDepth + 50) / 1000 * iIntWidth / 1000 * i_MATKG(i_MATID(), 1.1) * 2

        ' "PRS" selects the price branch; any other value returns a weight.
        If oArg.Item(1) = "PRS" Then

            Dim iPrc As Double = 0
            ' The bar article code is built from the length, so SLen 800 gives "BAR-800".
            Dim iArt As String = "BAR-" & iLength
            If O.GetPrice(iArt, iMtr) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iPrc += iMtr * iCOUNTTOT
            ' The sheet article, "SH-" plus the material code plus "-000", is priced against the
            ' four summed sheet weights.
            iArt = "SH-" & i_MATCOD(iMatID) & "-000"
            If O.GetPrice(iArt, iMtr) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iPrc += iMtr * (iKgSoffIn + iKgSoff + iKgSopL + iKgSopH)
            iResult = O.ToStr(O.ToRound(iPrc, 2, 0.5))

        Else

            Dim iKg As Object = 0
            Dim iArt As String = "BAR-" & iLength
            If O.GetKg(iArt, iKg) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            ' The bar weight is multiplied by the bar count, then added to the sheet weights and
            ' rounded to a whole number.
            iKg *= iCOUNTTOT
            iResult = O.ToStr(O.ToRound(iKgSoffIn + iKgSoff + iKgSopL + iKgSopH + iKg, 0, 0.5))

        End If

        oArg.Command = "/OK"
        Return iResult

    End Function

    Public Function HOODPRICE(oArg) As Object
        Dim iResult As Object
        Dim iCode As Object = oArg.Item(1)
        Dim iWid As Object = O.GetValue("SC.OUT.Width") / 1000
        Dim iHei As Object = O.GetValue("SC.OUT.Height") / 1000
        Dim iDep As Object = O.GetValue("SC.OUT.Depth") / 1000
        Dim iMatID As Object = O.GetValue("SC.INP.MatID")
        Dim iInox As Integer = 0
        ' Material 5 is weighed and coded as material 1, and the iInox flag adds the COLOUR-01
        ' article in the price branch.
        If iMatID = 5 Then
            iMatID = 1
            iInox = 1
        End If
        ' iM2 is (width + height) x 2.5 after division by 1000; 800 and 600 give 3.5.
        Dim iM2 = (iWid + iHei) * 2.5
        Dim iKg = iM2 * i_MATKG(iMatID, 1)


        If iCode = 1 Then
            Dim iPrzKit As Object
            ' Only the price branch raises the sheet weight by 1.15; the weight branch uses the
            ' raw value.
            iKg = iKg * 1.15
            Dim iArt As String = "SH-" & i_MATCOD(iMatID) & "-100"
            Dim iPrz As Object = 0.0
            If O.GetPrice(iArt, iPrzKit) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iPrz += iPrzKit * iKg
            iArt = "PRNO30"
            If O.GetPrice(iArt, iPrzKit) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            ' PRNO30 is taken per 4 x (width + height), CORNNO30 as eight pieces, and PLEGMA per
            ' width x height.
            iPrz += iPrzKit * (iWid + iHei) * 4
            iArt = "CORNNO30"
            If O.GetPrice(iArt, iPrzKit) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iPrz += iPrzKit * 8
            iArt = "PLEGMA"
            If O.GetPrice(iArt, iPrzKit) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iPrz += iPrzKit * (iWid * iHei)

            If iInox = 1 Then
                If O.GetPrice("COLOUR-01", iPrzKit) = False Then
                    iResult = ""
                    oArg.Command = "/OK"
                    Return iResult
                End If
                iPrz += iPrzKit * iM2
            End If

            iResult = O.ToStr(O.ToRound(iPrz, 2, 0.5))

        Else
            ' GetKg writes into iKg, so the sheet weight must be copied into iTmp before the first
            ' lookup overwrites it.
            Dim iTmp As Object = iKg
            Dim iArt As String = "PRNO30"
            If O.GetKg(iArt, iKg) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iTmp += iKg * (iWid + iHei) * 4
            iArt = "CORNNO30"
            If O.GetKg(iArt, iKg) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iTmp += iKg * 8
            iArt = "PLEGMA"
            If O.GetKg(iArt, iKg) = False Then
                iResult = ""
                oArg.Command = "/OK"
                Return iResult
            End If
            iTmp += iKg * (iWid * iHei)
            ' The weight total is rounded to a whole number.
            iResult = O.ToStr(O.ToRound(iTmp, 0, 0.5))

        End If

        oArg.Command = "/OK"
        Return iResult

    End Function

End Class
