' Computes text results for a product configurator: a description for an opening letter, a profile
' family for the active opening, and profile lengths, costs and piece counts for the frame.
' FA_OP_Descr, FA_SC_OP_Type and FA_PROFILE receive an argument object, read their inputs from its
' items and set its Command to "/OK" or "/ERRORE" after computing. FA_PROFILE hands its two
' letters to FA_I_PROFILE. FA_I_PROFILE calls FA_PROFILELEN three times to get the opening's
' length, height and width divided by 1000. It then combines these with material lookups and
' frame-type letters into the requested figure.
Partial Friend Class CCOMMON

    ''' <summary>
    ''' Maps the letter in the first item to a description. L, M, N and O share "Fan", and any other
    ''' value, including an empty one, gets "Opening", so every branch produces non-empty text.
    ''' </summary>
    Public Function FA_OP_Descr(ByVal oArg As Object)
        Dim sCarattere As String = oArg.Item(1)
        Dim sOp As String = ""
        Select Case sCarattere
            Case "A"
                sOp = "right"
            Case "B"
                sOp = "left"
            Case "C"
                sOp = "Top"
            Case "D"
                sOp = "Botton"
            Case "E"
                sOp = "Front"
            Case "F"
                sOp = "Frontal bottom horizontal"
            Case "G"
                sOp = "Frontal middle horizontal"
            Case "H"
                sOp = "Frontal top horizontal"
            Case "I"
                sOp = "Frontal left vertical"
            Case "J"
                sOp = "Frontal middle vertical"
            Case "K"
                sOp = "Frontal right vertical"
            Case "L", "M", "N", "O"
                sOp = "Fan"
            Case Else
                sOp = "Opening"

        End Select
        'Return
        FA_OP_Descr = sOp

        If FA_OP_Descr = "" Then
            oArg.Command = "/ERRORE"

        Else
            oArg.Command = "/OK"

        End If

    End Function
    Public Function FA_SC_OP_Type(ByVal oArg As Object)
        '*** ID INDATA
        Dim lIDOP As String = O.ExecuteString("{MI:GETACTID;OP}")
        '*** TYPE OPENING
        Dim lOPType As String = O.GetValue("OP" & lIDOP & ".OUT.airtyp")
        Dim sPath As String = ""
        ' Codes 1 and 4 give "ASP" and codes 2, 3, 5 and 7 give "ESP". Any other code, including
        ' an empty one, also gives "ASP".
        Select Case lOPType
            Case "1", "4"
                sPath = "ASP"
            Case "2", "3", "7", "5"
                sPath = "ESP"
            Case Else
                sPath = "ASP"

        End Select
        'Return
        FA_SC_OP_Type = sPath

        If FA_SC_OP_Type = "" Then
            oArg.Command = "/ERRORE"

        Else
            oArg.Command = "/OK"

        End If

    End Function


    ''' <summary>
    ''' sCarattere picks the output: "L" gives the accumulated profile length, "K" the cost and any
    ''' other letter the piece count. sTipo picks the profile family, "G", "P", "B" or "A". Any
    ''' other combination leaves all three accumulators at 0.
    ''' </summary>
    Public Function FA_I_PROFILE(ByVal sCarattere, ByVal sTipo)

        Dim dProfiliQt As Double = 0
        Dim dProfiliCost As Double = 0
        Dim dParPerimetro As Double = 0
        ' The three dimensions come back from FA_PROFILELEN already divided by 1000, so the 2.4
        ' width threshold below is in those units.
        Dim dLarghezzaOpening As Double = O.ToVal(FA_PROFILELEN("L"))
        Dim dOPHeight As Double = O.ToVal(FA_PROFILELEN("A"))
        Dim dOPWidth As Double = O.ToVal(FA_PROFILELEN("P"))
        Dim dprofLength As Double = 0
        Dim dParPerimetroPost As Double = 0
        dParPerimetro = 0


        '***************************************************
        '*** CALCOLO DEL PREZZO PER OGNI PARAMETRO
        '***************************************************
        Dim sIDCT As String = O.GetValue("GD.CT.ID")

        Dim sIDSC As String = O.GetValue("GD.CT.classco")

        'verifico che l'ID della Catena sia 1
        'verifico che la classe Commerciale sia "P50"

        sIDCT = 1
        ' Any class code other than "P50" is replaced, so the lookups below always search the
        ' material codes "P50G", "P50P" and "P50B".
        If sIDSC <> "P50" Then
            sIDSC = "P50"
        End If

        Dim sIDGOO As String = O.Lookup("MatID", "tblMat", "MatPrd='" & sIDSC & "G'")
        Dim sIDPOO As String = O.Lookup("MatID", "tblMat", "MatPrd='" & sIDSC & "P'")
        Dim sIDBOO As String = O.Lookup("MatID", "tblMat", "MatPrd='" & sIDSC & "B'")

        Dim dPROSG As Double = FA_MATID(sIDGOO, 999)
        Dim dPROSP As Double = FA_MATID(sIDPOO, 999)
        Dim dPROSB As Double = FA_MATID(sIDBOO, 999)

        'verifico che tipo di pezzi usa il poggia:
        '  - una linea questi pezzi possono essere piatto o L
        Dim sPogg As Object = FA_I_TipoTelaio("I")
        Dim sChiud As Object = FA_I_TipoTelaio("F")

        Dim oPerimetroPrezzo As Object
        Dim sIsoAngle1 As String = String.Empty
        Dim dIsoAngle1 As Double = 0
        Dim iSE As Integer = 0
        Dim bExtraRail As Boolean = False
        ' The String holds "False" or "True" as text and is turned back into a Boolean with CBool
        ' where it is tested.
        Dim sNoRVX As String = False
        sIsoAngle1 = O.GetValue("DS.OUT.SEIDS")
        If sIsoAngle1.Trim = "PTDF" Or sIsoAngle1 = "PTD" Or sIsoAngle1.Trim = "RTCF" Or sIsoAngle1 = "RTC" Then
            iSE = O.GetValue("DS.SE")
        End If
        If sIsoAngle1.Trim = "PTDF" Or sIsoAngle1 = "PTD" Then '1310
            dIsoAngle1 = O.GetValue("SE" & iSE & ".CO1.OUT.ptuk")
            ' Above 1420, a width over 2.4 sets the four-times multiplier (sNoRVX). A width of 2.4
            ' or less sets the doubling flag (bExtraRail) instead.
            If dIsoAngle1 > 1420 Then
                If dOPWidth > 2.4 Then
                    sNoRVX = True
                Else
                    bExtraRail = True
                End If
            End If
        End If

        Dim sscval As String = String.Empty
        sscval = O.ExecuteString("{MI:ACFIELD;SE" & iSE & ".SC;OUT.classkz;SSP;OUT.classco;NF}")

        '*** ENHANCEMENTS 2.3 - NO BARS WITH RVX  
        If Not bExtraRail And Not CBool(sNoRVX) Then
            If sscval.Trim.Length > 0 Then
                bExtraRail = True
            End If
        End If

        ' Each of the two frame letters equal to "G" adds twice the height. With a height of 1.2
        ' and both letters "G" the total is 4.8, which is multiplied by the G material value; the
        ' count stays 4.
        If sTipo = "G" Then
            If sPogg = "G" Then
                dprofLength = dOPHeight * 2
                dParPerimetro = dParPerimetro + dprofLength
                oPerimetroPrezzo = oPerimetroPrezzo + dprofLength
            End If
            If sChiud = "G" Then
                dprofLength = dOPHeight * 2
                dParPerimetro = dParPerimetro + dprofLength
                oPerimetroPrezzo = oPerimetroPrezzo + dprofLength
            End If
            dProfiliCost = oPerimetroPrezzo * dPROSG
            dProfiliQt = 4

        ElseIf sTipo = "P" Then
            ' Here each matching frame letter adds the full perimeter. A width of 1.3 and a height
            ' of 1.2 give 5.0 per letter.
            If sPogg = "P" Then
                'se la sezione è PIATTO LO SVILUPPO CORRISPONDE AL PERIMETRO DELL'OPENING
                dprofLength = (dOPWidth * 2) + (dOPHeight * 2)
                dParPerimetro = dParPerimetro + dprofLength
                oPerimetroPrezzo = oPerimetroPrezzo + dprofLength
            End If
            If sChiud = "P" Then
                dprofLength = (dOPWidth * 2) + (dOPHeight * 2)
                dParPerimetro = dParPerimetro + dprofLength
                oPerimetroPrezzo = oPerimetroPrezzo + dprofLength
            End If
            dProfiliCost = oPerimetroPrezzo * dPROSP
            dProfiliQt = 4

        Else
            ' Starts from four times the length with a count of 4. With a width of 1.336 and the
            ' first frame letter "G", the added 2.672 becomes 5.344 with the doubling flag (count
            ' 8) or 10.688 with the four-times flag (count 10).
            If sTipo = "B" Then
                oPerimetroPrezzo = dLarghezzaOpening * 4
                dProfiliQt = 4
                If sPogg = "G" Then
                    dprofLength = dOPWidth * 2
                    dProfiliQt = dProfiliQt + 2
                    '***************************************************************
                    'se si ha istanza sia con Tratto Corrente che Baguette 
                    'allora i profili estetici hanno un peso doppio: cioè 4 PROFILI ESTETICI BANCALE A TERRA
                    If bExtraRail = True Then
                        dprofLength = dprofLength * 2
                        dProfiliQt = dProfiliQt + 2
                    End If
                    If CBool(sNoRVX) Then
                        dprofLength = dprofLength * 4
                        dProfiliQt = dProfiliQt + 4
                    End If
                    oPerimetroPrezzo = oPerimetroPrezzo + dprofLength
                End If
                If sChiud = "G" Then
                    dprofLength = dOPWidth * 2
                    dProfiliQt = dProfiliQt + 2
                    '***************************************************************
                    'se si ha istanza sia con Tratto Corrente che Baguette 
                    'allora i profili estetici hanno un peso doppio: cioè 4 PROFILI ESTETICI BANCALE A SOFFITTO
                    If bExtraRail = True Then
                        dprofLength = dprofLength * 2
                        dProfiliQt = dProfiliQt + 2
                    End If

                    If CBool(sNoRVX) Then
                        dprofLength = dprofLength * 4
                        dProfiliQt = dProfiliQt + 4
                    End If

                    oPerimetroPrezzo = oPerimetroPrezzo + dprofLength
                End If

                dProfiliCost = oPerimetroPrezzo * dPROSB
                ' The B total is added to dParPerimetro as well as priced, so "L" and "K" report
                ' the same quantity, one as length and one as cost.
                dParPerimetro = dParPerimetro + oPerimetroPrezzo


            ElseIf sTipo = "A" And sCarattere = "L" Then
                If sPogg = "G" Then
                    dprofLength = (dOPWidth * 2) + (dOPHeight * 2)  'SE IL POGGIA E' IN PROFILI ESTETICI

                    '***************************************************************
                    'se si ha istanza sia con Tratto Corrente che Baguette 
                    'allora i profili estetici hanno un peso doppio: cioè 4 PROFILI ESTETICI BANCALE A TERRA
                    If bExtraRail = True Then
                        dprofLength = dprofLength * 2
                        dProfiliQt = dProfiliQt + 2
                    End If

                    If CBool(sNoRVX) Then
                        dprofLength = dprofLength * 4
                        dProfiliQt = dProfiliQt + 4
                    End If
                    '***************************************************************
                    dParPerimetro = dParPerimetro + dprofLength
                ElseIf sPogg = "P" Then
                    ' A "P" letter adds the plain perimeter without either multiplier.
                    dParPerimetroPost = (dOPWidth * 2) + (dOPHeight * 2)
                    dParPerimetro = dParPerimetro + dParPerimetroPost
                End If
                If sChiud = "G" Then
                    dprofLength = (dOPWidth * 2) + (dOPHeight * 2)

                    '***************************************************************
                    'se si ha istanza sia con Tratto Corrente che Baguette 
                    'allora i profili estetici hanno un peso doppio: cioè 4 PROFILI ESTETICI BANCALE A SOFFITTO
                    If bExtraRail = True Then
                        dprofLength = dprofLength * 2
                        dProfiliQt = dProfiliQt + 2
                    End If
                    '***************************************************************

                    If CBool(sNoRVX) Then
                        dprofLength = dprofLength * 4
                        dProfiliQt = dProfiliQt + 4
                    End If
                    '***************************************************************

                    dParPerimetro = dParPerimetro + dprofLength
                ElseIf sChiud = "P" Then
                    dParPerimetroPost = (dOPWidth * 2) + (dOPHeight * 2)
                    dParPerimetro = dParPerimetro + dParPerimetroPost
                End If

                ' Four times the length is always added after both frame letters are handled, even
                ' when neither matched.
                dprofLength = dLarghezzaOpening * 4


                dParPerimetro = dParPerimetro + dprofLength


            Else

            End If
        End If

        If sCarattere = "L" Then
            FA_I_PROFILE = O.ToStr(O.ToRound(dParPerimetro, 2, 0.5))
        ElseIf sCarattere = "K" Then
            FA_I_PROFILE = O.ToStr(O.ToRound(dProfiliCost, 2, 0.5))
        Else
            FA_I_PROFILE = O.ToStr(O.ToRound(dProfiliQt, 2, 0.5))
        End If

    End Function
    ''' <summary>
    ''' Item 1 is the output letter and item 2 the profile family, passed on unchanged to
    ''' FA_I_PROFILE.
    ''' </summary>
    Public Function FA_PROFILE(ByVal oArg As Object)

        Dim sCarattere As String = oArg.Item(1)
        Dim sTipo As String = oArg.Item(2)

        'Return
        FA_PROFILE = FA_I_PROFILE(sCarattere, sTipo)

        If FA_PROFILE = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If

    End Function
    ''' <summary>
    ''' Returns one frame dimension, "L", "A" or "P", after the frame-type allowance and fixed
    ''' offsets are taken off. Any other letter returns 0.
    ''' </summary>
    Public Function FA_PROFILELEN(ByVal sDimensione)
        'recupero IDCT dialogo
        Dim oCT As Object = O.GetValue("GD.CT.ID")
        ' The ID read above is replaced by 1, so Case 1 applies. All three cases use the same
        ' formulas.
        oCT = 1


        'recupero tipo Telaio 
        'verifico il tipo Telaio
        Dim oTipoTelaio As Object = FA_I_TipoTelaio("T")
        'setto le dimensioni dell'Opening
        Dim dWidth As Object = O.GetValue("DS.OUT.Width")
        Dim dHeight As Object = O.GetValue("DS.OUT.Height")
        Dim dLength As Object = O.GetValue("DS.OUT.Length")
        'inizializzo variabili
        Dim dSviluppoProfili As Double = 0
        Dim dOPCompHeight As Double = 0
        ' This result is held as an Integer, so the width is rounded to a whole number before it
        ' is divided by 1000.
        Dim dOPCompLen As Integer = 0
        Dim dScivolo As Double = 0
        Dim dValore As Double = 0

        ' The two-letter frame type sets an allowance counted twice. For example, "GG" gives 94,
        ' so a length of 2000 becomes 2000 - 94 - 70 = 1836. Any other type leaves the allowance
        ' at 0.
        Select Case oTipoTelaio
            Case "GG"
                dScivolo = 47 * 2
            Case "PG"
                dScivolo = 31 * 2
            Case "PP"
                dScivolo = 15 * 2
        End Select


        Select Case oCT
            Case 1
                dSviluppoProfili = dLength - dScivolo - 70
                dOPCompHeight = dHeight - 114
                dOPCompLen = dWidth - (114 + 50)

            Case 2
                dSviluppoProfili = dLength - dScivolo - 70
                dOPCompHeight = dHeight - 114
                dOPCompLen = dWidth - (114 + 50)

            Case 3
                dSviluppoProfili = dLength - dScivolo - 70
                dOPCompHeight = dHeight - 114
                dOPCompLen = dWidth - (114 + 50)
        End Select

        Select Case sDimensione
            Case "L"
                dValore = dSviluppoProfili
            Case "A"
                dValore = dOPCompHeight
            Case "P"
                dValore = dOPCompLen
        End Select
        ' Divides by 1000, so 1836 becomes 1.836 and a width of 1500 becomes 1336 / 1000 = 1.336.
        FA_PROFILELEN = O.ToStr(dValore / 1000)
    End Function
End Class
