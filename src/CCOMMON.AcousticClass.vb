' Maps a configuration read through O to a numeric code between 501 and 531, or to zero.
' FA_GetIndiceSonoro first scans the ids listed in "UN.SE" for any of four cgrp values. It then
' builds a dash-separated key from five material-id and thickness fields, replacing some of them
' with fixed values when such a group was found. The key is looked up in a fixed table, with a
' fallback on the key's last field, and one CT id overrides the result. The code is returned and
' also decides the text written to oArg.Command.
Imports System.Math

Partial Friend Class CCOMMON

    ''' <summary>
    ''' oArg must expose a writable Command member; it is accessed late-bound through Object. The
    ''' return value is always the same integer as IdError.
    ''' </summary>
    Public Function FA_GetIndiceSonoro(ByVal oArg As Object) As Object

        Dim IdError As Integer = 0
        Dim bTipoContro As Boolean = False
        Dim iIdMatID102 As Integer = 0
        Dim bDoppioG As Boolean = False
        Dim iMatIDFinale As Integer = 0
        Dim iMat102 As Integer, iMat104 As Integer, iMat104M As Integer, iMat102M As Integer
        Dim iIdConcat As Integer = 0
        Dim sVetroVet() As String
        ' "UN.SE" is a comma-separated list of ids, and each id is spliced into a lookup path of
        ' the form "SE<id>.AC".
        Dim sVetri As String = O.GetValue("UN.SE")
        sVetroVet = Split(sVetri, ",")

        Dim Index As Integer
        For Index = 0 To UBound(sVetroVet)
            ' A nonzero result from ListID means that cgrp value is present for this id; the four
            ' lookups are tested together below.
            iMat102 = O.ListID("SE" & sVetroVet(Index) & ".AC", "OUT.cgrp", "SNDPR40")
            iMat102M = O.ListID("SE" & sVetroVet(Index) & ".AC", "OUT.cgrp", "SNDPRM40")
            iMat104 = O.ListID("SE" & sVetroVet(Index) & ".AC", "OUT.cgrp", "SNDPR100")
            iMat104M = O.ListID("SE" & sVetroVet(Index) & ".AC", "OUT.cgrp", "SNDPRM100")


            ' Only the first id with any match is used, because Exit For stops the scan there.
            ' Later ids are never examined.
            If iMat102 <> 0 Or iMat104 <> 0 Or iMat102M <> 0 Or iMat104M <> 0 Then
                bDoppioG = True
                If iMat102 <> 0 Or iMat102M <> 0 Then iIdConcat = 102
                ' This test runs after the 102 test, so 104 takes precedence when both kinds are
                ' present.
                If iMat104 <> 0 Or iMat104M <> 0 Then iIdConcat = 104
                If iMat104M <> 0 Then
                    iMatIDFinale = O.GetValue("AC" & iMat104M & ".OUT.matid")
                    bTipoContro = True
                End If
                ' When both "M" variants are present, this assignment runs last, so the 102M
                ' material id replaces the 104M one.
                If iMat102M <> 0 Then
                    iMatIDFinale = O.GetValue("AC" & iMat102M & ".OUT.matid")
                    bTipoContro = True
                End If
                Exit For
            End If
        Next
        Dim sVetroStringa As String

        sVetroStringa = ""

        ' The key has the shape "1-MatID1-Thk1-MatID2-Thk2-last", and every case in the Select
        ' below follows that shape.
        sVetroStringa = sVetroStringa & "1" & "-"
        sVetroStringa = sVetroStringa & O.GetValue("GD.CQ.MatID1") & "-"


        ' When a group was found, the first thickness is fixed at 1.2 instead of being read from
        ' Thk1.
        If bDoppioG = True Then
            sVetroStringa = sVetroStringa & "1.2-"
        Else
            sVetroStringa = sVetroStringa & O.ToStr(O.GetValue("GD.CQ.Thk1")) & "-"
        End If

        ' Only the "M" variants replace the second material id and fix the second thickness at
        ' 0.8. A plain 102 or 104 match keeps MatID2 and Thk2.
        If bDoppioG = True And bTipoContro = True Then
            sVetroStringa = sVetroStringa & iMatIDFinale & "-"
        Else
            sVetroStringa = sVetroStringa & O.GetValue("GD.CQ.MatID2") & "-"
        End If

        If bDoppioG = True And bTipoContro = True Then
            sVetroStringa = sVetroStringa & "0.8-"
        Else
            sVetroStringa = sVetroStringa & O.ToStr(O.GetValue("GD.CQ.Thk2")) & "-"
        End If

        ' The last field is 102 or 104 when a group was found, and MatID7 otherwise. iIdMatID102
        ' keeps that value for the fallback lookup.
        If bDoppioG = True Then
            sVetroStringa = sVetroStringa & iIdConcat
            iIdMatID102 = iIdConcat
        Else
            sVetroStringa = sVetroStringa & O.GetValue("GD.CQ.MatID7")
            iIdMatID102 = O.GetValue("GD.CQ.MatID7")
        End If

        ' Thicknesses converted with ToStr may contain a decimal comma. Turning commas into dots
        ' lets the keys match the literals below. For example, MatID1 42, Thk1 "1,2", MatID2 5,
        ' Thk2 "0,6" and MatID7 104 give "1-42-1.2-5-0.6-104", which maps to 506.
        sVetroStringa = Replace(sVetroStringa, ",", ".")

        ' Each case needs an exact string match, so a thickness written as "0.60" instead of "0.6"
        ' falls through to Case Else.
        Select Case sVetroStringa

            Case Is = "1-42-0.6-1-0.6-101", "1-1-0.6-1-0.6-101", "1-1-0.6-2-0.6-101", "1-42-0.6-2-0.6-101", "1-42-0.6-5-0.6-101", "1-2-0.6-1-0.6-101", "1-2-0.6-2-0.6-101" : IdError = 501
            Case Is = "1-1-1.2-1-0.6-101", "1-42-0.6-1-1.2-101", "1-42-1.2-5-0.6-101", "1-42-1.2-2-0.6-101", "1-42-1.2-2-0.8-101", "1-42-1.2-1-0.6-101", "1-42-1.2-1-1.2-101" : IdError = 502
            Case Is = "1-42-1.2-5-1.2-101" : IdError = 503
            Case Is = "1-2-0.6-2-1.5-101" : IdError = 504
            Case Is = "1-2-0.8-2-0.8-104", "1-42-1.2-1-1.2-104", "1-42-1.2-5-1.2-104", "1-42-1.2-2-1.5-104" : IdError = 505
            Case Is = "1-42-1.2-1-0.6-104" : IdError = 506
            Case Is = "1-42-1.2-2-0.6-104" : IdError = 506
            Case Is = "1-42-1.2-5-0.6-104" : IdError = 506
            Case Is = "1-42-1.2-4-0.8-104" : IdError = 507
            Case Is = "1-42-1.2-40-0.8-104" : IdError = 507
            Case Is = "1-42-1.2-4-1.5-104" : IdError = 507
            Case Is = "1-4-1.5-2-0.6-104" : IdError = 508
            Case Is = "1-4-1.5-4-0.8-104" : IdError = 509
            Case Is = "1-1-1.2-1-1.2-102", "1-42-1.2-1-1.2-102", "1-42-1.2-5-1.2-102" : IdError = 510
            Case Is = "1-1-1.2-1-0.6-102" : IdError = 511
            Case Is = "1-1-1.2-2-0.6-102" : IdError = 511
            Case Is = "1-42-1.2-1-0.6-102" : IdError = 511
            Case Is = "1-42-1.2-5-0.6-102" : IdError = 511
            Case Is = "1-42-1.2-2-0.6-102" : IdError = 511
            Case Is = "1-4-1.5-2-0.6-102" : IdError = 512
            Case Is = "1-4-1.5-4-0.8-102" : IdError = 513
            Case Is = "1-42-1.2-4-0.8-102" : IdError = 514
            Case Is = "1-42-1.2-40-0.8-102" : IdError = 514
            Case Is = "1-4-1.5-1-1.2-102" : IdError = 515
            Case Is = "1-4-0.8-40-0.8-102" : IdError = 516
            Case Is = "1-2-0.6-1-0.6-102" : IdError = 517
            Case Is = "1-2-0.6-2-0.6-102" : IdError = 517
            Case Is = "1-2-0.6-40-0.8-102" : IdError = 517
            Case Is = "1-4-0.8-4-0.8-101" : IdError = 518
            Case Is = "1-4-0.8-40-0.8-101" : IdError = 518
            Case Is = "1-4-1.5-4-0.8-101" : IdError = 519
            Case Is = "1-4-1.5-2-0.6-101" : IdError = 520
            Case Is = "1-4-0.8-1-0.6-101" : IdError = 521
            Case Is = "1-4-0.8-2-0.6-101" : IdError = 521
            Case Is = "1-42-0.6-4-0.8-101" : IdError = 521
            Case Is = "1-42-0.6-40-0.8-101" : IdError = 521
            Case Is = "1-2-0.6-40-0.8-101" : IdError = 521
            Case Is = "1-42-1.2-40-0.8-101" : IdError = 522
            Case Is = "1-42-1.2-4-0.8-101" : IdError = 522
            Case Is = "1-4-1.5-1-1.2-101" : IdError = 523
            Case Is = "1-4-1.5-4-1.5-101" : IdError = 524
            Case Is = "1-1-1.2-143-0.8-102" : IdError = 525
            Case Is = "1-42-1.2-143-0.8-102" : IdError = 525
            Case Is = "1-42-1.2-144-0.8-102" : IdError = 525
            Case Is = "1-42-1.2-145-0.8-102" : IdError = 525
            Case Is = "1-2-0.6-143-0.8-102" : IdError = 526
            Case Is = "1-2-0.6-144-0.8-102" : IdError = 526
            Case Is = "1-2-0.6-145-0.8-102" : IdError = 526
            Case Is = "1-4-1.5-143-0.8-102" : IdError = 527
            Case Is = "1-4-1.5-144-0.8-102" : IdError = 527
            Case Is = "1-4-1.5-145-0.8-102" : IdError = 527
            Case Is = "1-1-1.2-143-0.8-104" : IdError = 528
            Case Is = "1-42-1.2-143-0.8-104" : IdError = 528
            Case Is = "1-42-1.2-144-0.8-104" : IdError = 528
            Case Is = "1-42-1.2-145-0.8-104" : IdError = 528
            Case Is = "1-2-0.6-143-0.8-104" : IdError = 529
            Case Is = "1-2-0.6-144-0.8-104" : IdError = 529
            Case Is = "1-2-0.6-145-0.8-104" : IdError = 529
            Case Is = "1-4-1.5-143-0.8-104" : IdError = 530
            Case Is = "1-4-1.5-144-0.8-104" : IdError = 530
            Case Is = "1-4-1.5-145-0.8-104" : IdError = 530

            Case Else
                ' For an unlisted key, the code depends only on the last field: 101 gives 501, 102
                ' gives 510, 104 gives 505, and any other value gives 0.
                Select Case iIdMatID102
                    Case Is = "101" : IdError = 501
                    Case Is = "102" : IdError = 510
                    Case Is = "104" : IdError = 505
                    Case Else : IdError = 0
                End Select
        End Select


        ' This check runs after the table lookup, so a CT id of 8 replaces whatever code was
        ' found.
        If O.GetValue("GD.CT.ID") = 8 Then
            IdError = 531
        End If

        ' Any nonzero code sets "/OK". Only a zero code sets "/ERRORE".
        If IdError Then
            FA_GetIndiceSonoro = IdError
            oArg.Command = "/OK"
        Else
            FA_GetIndiceSonoro = IdError
            oArg.Command = "/ERRORE"
        End If

    End Function
End Class
