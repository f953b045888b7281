' Builds a statistics record for the current selection and stores it in an Access database through
' OLE DB, alongside two small checks that return 1 or 0. FA_Statistiche reads header, unit, design
' and service values from the shared O object through GetValue and ExecuteString. It joins them
' into a '#'-separated data string, a cleaned unique code and a position id. It then replaces the
' row keyed by RID in the Selezioni table. IsEuro tests the user level, and filF7 scans the unit's
' services for filter configurations.
Imports DrakeUI.Framework

Partial Class CCOMMON

    ''' <summary>
    ''' Returns True on every path: when RID is empty, after a successful write, and after a
    ''' database error has been shown in a message box.
    ''' </summary>
    Function FA_Statistiche(ByVal oArg As Object)

        Dim RID As String
        Dim POSID As String
        Dim datarich As String
        Dim datarichold As String
        Dim s1 As String
        Dim OFF As String

        ' RID becomes the Chiave key of the stored row, and datarich is stored unchanged as its
        ' own column.
        RID = O.GetValue("HDR.POS.rid")
        POSID = O.GetValue("HDR.POS.posid")
        datarich = O.GetValue("HDR.POS.moddta")
        datarichold = String.Empty
        s1 = String.Empty

        ' OFF is kept as the fallback value for POSID further down.
        OFF = O.GetValue("HDR.PRO.oid")

        'costruisce la stringa codice univoco
        '
        s1 += O.GetValue("HDR.PRO.oid") & "-"
        s1 += O.GetValue("HDR.PRO.name1") & "-"
        s1 += O.GetValue("HDR.POS.posid") & "-"
        ' The code is oid-name1-posid-descr, built before any filtering.
        s1 += O.GetValue("HDR.POS.descr")

        'aggiunto il 06/07/2021
        ' -- elimino tutti i caratteri strani
        ' -- per esempio anglosassoni con due puntini sopra o due puntini sotto
        ' -- che fanno casino quando si va di trasfertello
        s1 = System.Text.RegularExpressions.Regex.Replace(s1, "[^A-Za-z0-9\-/]", "")

        ' StartsWith is checked on the untrimmed value and the length on the trimmed one.
        ' "8123456" is kept, while "7123456", "81234" or " 8123456" are replaced by the trimmed
        ' OFF.
        If (POSID.StartsWith("8") And POSID.Trim.Length = 7) Then
            'ok lascio l'id5
        Else
            ' arrotondamento con id8 nullo o non valido
            '
            POSID = OFF.Trim
        End If


        ' With no RID nothing is written, although s1 and POSID have already been computed.
        If RID.Length = 0 Then Return True

        Dim flagArr As String
        Dim Msg As String
        Dim appStringa() As String
        Dim numeloserv As String

        Dim idx As Integer
        Dim appArr As New ArrayList

        'ricavo i dati da scrivere
        numeloserv = ""

        ' -- dati del progetto
        ' -- -----------------
        datarichold += O.GetValue("HDR.POS.prveru")
        ' Each field's position in datarichold is fixed by the order of these appends, so
        ' inserting or removing one shifts every later field.
        datarichold += "#" & O.GetValue("UN1.AVAR.fld1")

        'modifica 09.03.21
        ' così faccio arrotondamento per difetto
        ' però anche il foglio excel SEMPRE per arrodondamento per DIFETTO
        ' ?? non so se queste considerazioni potrebbero comparire
        ' ?? in un giorno lontano ... tuttavia sono note
        '
        flagArr = O.GetValue("GD.DES.fmode")
        ' An empty rounding mode is stored as "0" so the field is never blank.
        If flagArr = "" Then
            flagArr = "0"
        End If
        datarichold = datarichold & "#" & flagArr
        ' '' fine modifica


        datarichold += "#" & O.GetValue("GD.NRES.OUT.untp")
        datarichold += "#" & O.GetValue("GD.CER.id")

        ' Model names get an "FM" prefix and lose their spaces, e.g. "ABC 12" becomes "FMABC12".
        datarichold += "#FM" & O.GetValue("UN1.US.model").ToString.Replace(" ", "")

        datarichold += "#" & O.GetValue("UN1.US.modelf").ToString.Replace(" ", "")
        datarichold += "#" & O.GetValue("UN1.airflow")

        flagArr = O.GetValue("UN2.US.unitid")

        ' A "?" unit id adds three "-" placeholders, the same count of fields as the else branch,
        ' so later positions do not move.
        If flagArr = "?" Then
            datarichold += "#-#-#-"

        Else
            datarichold += "#FM" & O.GetValue("UN2.US.model").ToString.Replace(" ", "")

            datarichold += "#" & O.GetValue("UN2.US.modelf").ToString.Replace(" ", "")
            datarichold += "#" & O.GetValue("UN2.airflow")

        End If

        'modifica 09.03.22
        flagArr = O.GetValue("GD.DES.asideop")

        ' Same defaulting to "0" as the rounding mode above.
        If flagArr = "" Then
            flagArr = "0"
        End If

        datarichold += "#" & flagArr

        'modifica 04.06.21
        '
        ' smussatura unica temporanea per ditta
        flagArr = "ATPGP"

        ' Always the constant "ATPGP", whatever the selection.
        datarichold += "#" & flagArr

        ' Material ids and thicknesses are appended in this fixed order, 5, 1, 2, 3, 7, 6,
        ' followed by the energy fields.
        datarichold += "#" & O.GetValue("GD.CQ.matid5")
        datarichold += "#" & O.GetValue("GD.CQ.matid1")
        datarichold += "#" & O.GetValue("GD.CQ.thk1")
        datarichold += "#" & O.GetValue("GD.CQ.matid2")
        datarichold += "#" & O.GetValue("GD.CQ.thk2")
        datarichold += "#" & O.GetValue("GD.CQ.matid3")
        datarichold += "#" & O.GetValue("GD.CQ.thk3")
        datarichold += "#" & O.GetValue("GD.CQ.matid7")
        datarichold += "#" & O.GetValue("GD.CQ.matid6")
        datarichold += "#" & O.GetValue("GD.MSR.active")
        datarichold += "#" & O.GetValue("GD.NRES.INP.exclr")
        datarichold += "#" & O.GetValue("GD.RES.OUT.erp2018")
        datarichold += "#" & O.GetValue("GD.NRES.OUT.etat")
        datarichold += "#" & O.GetValue("GD.NRG.eclass")

        flagArr = O.GetValue("GD.ds")
        ' Only the number of entries in GD.ds is used. The loop reads DS1..DSn by position, so
        ' "3,7" reads DS1 and DS2, not DS3 and DS7.
        appStringa = StringEx.Split(flagArr, ",", False)

        numeloserv = String.Empty
        For idx = 1 To appStringa.Length()

            numeloserv += O.GetValue("DS" & idx & ".OUT.seids")

            ' The hyphen goes between seids values only, giving e.g. "A-B" for two entries.
            If idx < appStringa.Length Then
                numeloserv += "-"
            End If
        Next
        datarichold += "#" & numeloserv

        ' Elaboro tutti i servizi della selezione
        ' fare attenzione prendo tutti i servizi UN1 + UN2

        Dim appListSe() As String
        Dim Listkz As String


        Dim myTypeSe As String
        Dim Geo1 As String
        Dim FabName As String

        Dim ListKVT1 As String
        Dim ListFAB As String
        Dim ListELT As String
        Dim ListPOS As String
        Dim ListFiltri As String
        Dim ListFiltri_SI_NO As String

        appListSe = Nothing

        Dim Q1 As Integer
        Dim Q2 As Integer

        Geo1 = String.Empty
        ListFAB = String.Empty
        ListPOS = String.Empty
        ListKVT1 = String.Empty
        ListELT = String.Empty
        ListFiltri = String.Empty
        ListFiltri_SI_NO = String.Empty
        FabName = String.Empty
        Msg = String.Empty

        Q1 = 0
        Q2 = 0

        Listkz = O.GetValue("UN2.se")
        numeloserv = O.GetValue("UN1.se")
        ' UN2's services are added only when UN2.se is not "?". For example, UN1 "1,2" and UN2 "5"
        ' give the list "1,2,5".
        If Listkz <> "?" Then
            numeloserv += "," & Listkz
        End If
        appListSe = StringEx.Split(numeloserv, ",", False)

        For idx = 0 To appListSe.Length - 1

            ' The service's classkz decides which of the six lists it contributes to.
            Listkz = O.GetValue("SE" & appListSe(idx) & ".OUT.classkz")


            ' Within each list, entries are separated by '|' and subfields by '§'. The Length = 0
            ' tests keep a '|' from leading the list.
            Select Case Listkz

                'Pompe di calore VR+VF
                Case "VR", "VF"
                    'i giorni successivi potrebbero cambiare la fabrica !!!!
                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")

                    ' These are assigned to Integer, so the values are converted. fqta 2 and rqta
                    ' 3 give "NAME§6".
                    Q1 = O.GetValue("SE" & appListSe(idx) & ".CO1.INP.fqta")
                    Q2 = O.GetValue("SE" & appListSe(idx) & ".CO1.INP.rqta")

                    If ListFAB.Length = 0 Then
                        ListFAB += FabName & "§" & (Q1 * Q2).ToString
                    Else
                        ListFAB += "|" & FabName & "§" & (Q1 * Q2).ToString
                    End If
                    ' Any LISTTEST result other than 0 sets the flag. It is never cleared, so one
                    ' matching VR/VF service leaves "SI", and otherwise the field stays empty.
                    Msg = O.ExecuteString("{MI:LISTTEST;SE" & appListSe(idx) & ".SC;OUT.classkz;REP}")
                    If Msg <> 0 Then
                        ListFiltri_SI_NO = "SI"
                    End If


                    'Pompe di calore VR+VF theta
                Case "RTC", "RTCF"

                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")
                    If ListPOS.Length = 0 Then
                        ' Both RTC and RTCF are tagged ROTAT, and PTD/PTDF below are tagged
                        ' PIASTRE, all in ListPOS.
                        ListPOS += "ROTAT" & "§" & FabName
                    Else
                        ListPOS += "|" & "ROTAT" & "§" & FabName
                    End If

                    'Pompe di calore VR+VF PLU
                Case "PTD", "PTDF"

                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")
                    If ListPOS.Length = 0 Then
                        ListPOS += "PIASTRE" & "§" & FabName
                    Else
                        ListPOS += "|" & "PIASTRE" & "§" & FabName
                    End If

                    'Scambiatori WTH WTK WTE ERH ERC 
                Case "WTH"

                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")
                    Geo1 = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.geo")
                    If ListKVT1.Length = 0 Then
                        ' WTH is tagged HOT and WTK COLD, each with its manufacturer name and CO1
                        ' geometry.
                        ListKVT1 += "HOT" & "§" & FabName & "§" & Geo1
                    Else
                        ListKVT1 += "|" & "HOT" & "§" & FabName & "§" & Geo1
                    End If

                Case "WTK"

                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")
                    Geo1 = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.geo")
                    If ListKVT1.Length = 0 Then
                        ListKVT1 += "COLD" & "§" & FabName & "§" & Geo1
                    Else
                        ListKVT1 += "|" & "COLD" & "§" & FabName & "§" & Geo1
                    End If

                Case "WTE"


                    If ListKVT1.Length = 0 Then
                        ' WTE adds a bare "ELETTR" entry with no manufacturer or geometry
                        ' subfields.
                        ListKVT1 += "ELETTR"
                    Else
                        ListKVT1 += "|" & "ELETTR"
                    End If

                Case "ERC"

                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")
                    ' ERC takes its geometry from KVT2, while ERH below reads KVT1.
                    Geo1 = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.KVT2.geo")
                    If ListKVT1.Length = 0 Then
                        ListKVT1 += "COLD" & "§" & FabName & "§" & Geo1
                    Else
                        ListKVT1 += "|" & "COLD" & "§" & FabName & "§" & Geo1
                    End If

                Case "ERH"

                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")
                    Geo1 = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.KVT1.geo")
                    If ListKVT1.Length = 0 Then
                        ListKVT1 += "HOT" & "§" & FabName & "§" & Geo1
                    Else
                        ListKVT1 += "|" & "HOT" & "§" & FabName & "§" & Geo1
                    End If

                Case "HK"

                    ' HK adds two entries, CO1 as HOT and then CO2 as COLD, and KH below does the
                    ' reverse.
                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")
                    Geo1 = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.geo")
                    If ListKVT1.Length = 0 Then
                        ListKVT1 += "HOT" & "§" & FabName & "§" & Geo1
                    Else
                        ListKVT1 += "|" & "HOT" & "§" & FabName & "§" & Geo1
                    End If

                    'modifica 07.10.22
                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO2.OUT.FAB.name")
                    Geo1 = O.GetValue("SE" & appListSe(idx) & ".CO2.OUT.geo")
                    If ListKVT1.Length = 0 Then
                        ListKVT1 += "COLD" & "§" & FabName & "§" & Geo1
                    Else
                        ListKVT1 += "|" & "COLD" & "§" & FabName & "§" & Geo1
                    End If

                Case "KH"

                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")
                    Geo1 = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.geo")
                    If ListKVT1.Length = 0 Then
                        ListKVT1 += "COLD" & "§" & FabName & "§" & Geo1
                    Else
                        ListKVT1 += "|" & "COLD" & "§" & FabName & "§" & Geo1
                    End If

                    'modifica 07.10.22
                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO2.OUT.FAB.name")
                    Geo1 = O.GetValue("SE" & appListSe(idx) & ".CO2.OUT.geo")
                    If ListKVT1.Length = 0 Then
                        ListKVT1 += "HOT" & "§" & FabName & "§" & Geo1
                    Else
                        ListKVT1 += "|" & "HOT" & "§" & FabName & "§" & Geo1
                    End If

                Case "F"

                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")
                    ' A filter entry pairs the manufacturer with the component's own classkz. F
                    ' adds one entry, and FTH adds two, from CO1 and CO2.
                    myTypeSe = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.classkz")
                    If ListFiltri.Length = 0 Then
                        ListFiltri += FabName & "§" & myTypeSe
                    Else
                        ListFiltri += "|" & FabName & "§" & myTypeSe
                    End If

                Case "FTH"

                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")
                    myTypeSe = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.classkz")
                    If ListFiltri.Length = 0 Then
                        ListFiltri += FabName & "§" & myTypeSe
                    Else
                        ListFiltri += "|" & FabName & "§" & myTypeSe
                    End If

                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO2.OUT.FAB.name")
                    myTypeSe = O.GetValue("SE" & appListSe(idx) & ".CO2.OUT.classkz")
                    If ListFiltri.Length = 0 Then
                        ListFiltri += FabName & "§" & myTypeSe
                    Else
                        ListFiltri += "|" & FabName & "§" & myTypeSe
                    End If

                Case "DB"

                    FabName = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.FAB.name")
                    If ListELT.Length = 0 Then
                        ' DB adds "VAP§name", and WB adds a bare "PACCO".
                        ListELT += "VAP" & "§" & FabName
                    Else
                        ListELT += "|" & "VAP" & "§" & FabName
                    End If

                Case "WB"
                    If ListELT.Length = 0 Then
                        ListELT += "PACCO"
                    Else
                        ListELT += "|" & "PACCO"
                    End If

                ' Classes not listed add nothing to any list.
                Case Else


            End Select


        Next

        ' All six lists are appended even when empty, so the field count is the same for every
        ' selection.
        datarichold += "#" & ListFAB
        datarichold += "#" & ListPOS
        datarichold += "#" & ListKVT1
        datarichold += "#" & ListELT
        datarichold += "#" & ListFiltri
        datarichold += "#" & ListFiltri_SI_NO

        Dim imballo As String


        ' The ACFIELD result is stored as returned.
        imballo = O.ExecuteString("{MI:ACFIELD;GD.AC;OUT.cgrp;PACK;OUT.textext;NF}")

        datarichold += "#" & imballo

        imballo = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;CONTAINER}")
        ' A LISTTEST result of 1 means CONTAINER, and anything else is stored as CAMION.
        If imballo = 1 Then
            imballo = "CONTAINER"
        Else
            imballo = "CAMION"
        End If
        datarichold += "#" & imballo

        datarichold += "#" & O.GetValue("HDR.POS.weight")

        datarichold += "#" & O.GetValue("HDR.POS.ezprst")
        Dim myRegg As Double
        Dim myCarte As Double
        Dim myPall As Double


        myRegg = O.GetValue("HDR.POS.ezprspz")
        myCarte = O.GetValue("HDR.POS.ezprspa")
        myPall = O.GetValue("HDR.POS.ezprspp")

        ' The three values are summed as Double and formatted with the current culture, e.g. 1.5 +
        ' 2 + 10 gives "13.5" or "13,5".
        datarichold += "#" & (myRegg + myCarte + myPall).ToString

        Dim strconn As String
        Try

            strconn = "Provider=Microsoft.ACE.OLEDB.12.0;" &
                "Data Source=M:\XX_Ced\Rilasci\Industrializzazione\Aircalc.accdb;" &
                "Persist Security Info=False;"



            ' The Using block closes the connection even when a command throws.
            Using conn As New System.Data.OleDb.OleDbConnection(strconn)
            conn.Open()
            ' Deleting by Chiave first means a repeated run for the same RID replaces its row
            ' instead of adding a second one.
            Dim mSQL As String = "delete from Selezioni where Chiave= ? "
            Dim cmm As New System.Data.OleDb.OleDbCommand(mSQL, conn)
            cmm.Parameters.AddWithValue("@Chiave", RID)
            cmm.ExecuteNonQuery()
            cmm = Nothing
            ' The insert has no column list, so the five values must match the table's column
            ' order. OLE DB binds '?' parameters by position, not by the "@" names, so the
            ' AddWithValue order must stay as it is.
            mSQL = "insert into Selezioni values (?, ?, ?, ?, ?)"
            cmm = New System.Data.OleDb.OleDbCommand(mSQL, conn)
            cmm.Parameters.AddWithValue("@Chiave", RID)
            cmm.Parameters.AddWithValue("@Posid", POSID)
            cmm.Parameters.AddWithValue("@Datarich", datarich)
            cmm.Parameters.AddWithValue("@Dati", datarichold)
            cmm.Parameters.AddWithValue("@Codice", s1)
            cmm.ExecuteNonQuery()

            conn.Close()
            End Using
        Catch ex As Exception
            ' Errors are only shown to the user, and execution continues to Return True.
            MsgBox(ex.Message)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' verifica se sto lavorando su euro o su gran bretagna
    ''' </summary>
    ''' <param name="oArg"></param>
    ''' <returns></returns>
    Function IsEuro(ByVal oArg As Object)

        Dim iRet As Integer
        Dim uslev As Integer


        iRet = 0

        ' The returned text is converted to Integer for the range test.
        uslev = O.ExecuteString("{MI:GETUSERLEVEL}")
        ' Only levels 7 and 8 give 1, so 6 gives 0 and 8 gives 1.
        If uslev >= 7 AndAlso uslev <= 8 Then
            iRet = 1
        End If
        Return iRet

    End Function

    ''' <summary>
    ''' verifica se sono in caso scambiatore + filtri oppure aerotermo riquadrante filtri
    ''' </summary>
    ''' <param name="oArg"></param>
    ''' <returns></returns>
    Function filF7(ByVal oArg As Object)

        Dim iRet As Integer
        iRet = 0

        Dim SE As String
        Dim appListSe() As String
        Dim idx As Integer
        Dim upboard As Integer

        ' UN.SE is a comma-separated list of service numbers, each read back as an "SE<n>" key.
        SE = O.GetValue("UN.SE")
        appListSe = Split(SE, ",")


        Dim Listkz As String
        Dim myTypeSe As String

        For idx = 0 To UBound(appListSe)

            ' classkz is trimmed before comparing, so padded values still match.
            Listkz = O.GetValue("SE" & appListSe(idx) & ".OUT.classkz").ToString.Trim

            'Scambiatore + Filtri
            If Listkz = "FTH" Then
                ' The first FTH service ends the scan with 1.
                iRet = 1
                Exit For
            End If

            'modifica 08.06.21
            'controllo aerotermo riquadrato filtri
            If Listkz = "F" Then
                myTypeSe = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.classkz").ToString.Trim
                ' The empty Then branch skips component types other than CFT, CFA and CFK, so only
                ' those three reach the fclass test.
                If myTypeSe <> "CFT" And myTypeSe <> "CFA" And myTypeSe <> "CFK" Then
                Else
                    'andare a verificare il valore dell upboard
                    '
                    upboard = O.GetValue("SE" & appListSe(idx) & ".CO1.OUT.fclass")

                    ' An fclass above 6 gives 1, so 7 returns 1 while 6 moves on to the next
                    ' service.
                    If upboard > 6 Then
                        iRet = 1
                        Exit For
                    End If
                End If  'fine guardare filtri

            End If      'se aerotermo ?
        Next

        ' Returns 0 when no service met either condition.
        Return iRet

    End Function
End Class
