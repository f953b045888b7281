Imports airCalcMacroWrapper
Imports SaaUI
Imports DrakeUI.Framework
Imports System.Windows.Forms

Partial Class CCOMMON

    ''' <summary>
    ''' Returns False when no point is needed. Otherwise the answer depends on the command: "test"
    ''' gives True. "value" gives "1;4" when an inlet guard is present or will be added, and 7 when
    ''' not. "check" gives True or 0, and any other command gives 0. The return type is Object, so
    ''' callers get a Boolean, a String or an Integer.
    ''' </summary>
    Public Function FA_PTS_BeforeFan(oArg As Object)
        ' Funzione che genera i punti in n corrispondenza di flussi piccoli a monte del ventilatore
        ' da invocarsi con el tipo di richiesta "F1"
        ' una serie di condizioni viene controllata prima di generare i punti
        ' comando generato es. M:FA_PTS_BeforeFan;Test
        ' M:FA_PTS_BeforeFan;Value 
        Dim intRetVal As Integer = 0
        Dim strCommand As String = String.Empty
        Dim strIdUnSE As String = String.Empty
        Dim bScartaUnita As Boolean = False
        Dim strTipoSE As String = String.Empty
        Dim bIsInletVf As Boolean = False
        Dim intRevOutput As Integer = 0


        ' leggo il valore della revisione in uscita
        intRevOutput = O.GetValue("RT.OUT.revid")

        ' leggo il comando passato 
        strCommand = oArg.Item(1)

        ' Logica per definire se il punto deve essere generato

        ''identifico la prima sezione a valle successiva 
        strIdUnSE = O.GetValue("UN.SE+1.OUT.classkz")

        ' Se la serie è di tipo "PTD" questo punto NON deve essere generato
        strTipoSE = O.GetValue("SE.OUT.classkz")

        ' identifico il tipo della serie successiva
        Select Case strIdUnSE
            Case "VF", "VR"
                ' se la serie successiva è VF o VR
                bScartaUnita = True
                If strIdUnSE = "VF" Then
                    Dim strNumCo As String = Split(O.GetValue("UN.SE+1.CO"), ",")(0)
                    Dim _Valore As Boolean = False
                    ' UN.SE+1.CO lists the section's components ("12,13"); the first is tested.
                    _Valore = O.ExecuteString("{MI:LISTTEST;CO" & strNumCo & ".ac;OUT.textext;INLETVF}") '   M:FA_VALUECO;41.2;coparamtoget2 se torna 1 --> c'è inlet guard
                    bIsInletVf = _Valore
                End If

            ' L, UM and UL sections are looked through: the point is enabled only when the section
            ' after them is VF or VR. bIsInletVf stays False on this path, so "value" and "check"
            ' rely only on Extra_WillAddInletGuard.
            Case "L", "UM", "UL"
                ' test pesco la seconda unita a valle
                strIdUnSE = O.GetValue("UN.SE+2.OUT.classkz")
                If strIdUnSE = "VF" Or strIdUnSE = "VR" Then

                    bScartaUnita = True

                Else

                    bScartaUnita = False

                End If

            Case "?"
                ' se la serie è vuota non deve essere generato
                bScartaUnita = False

            Case Else

                ' se la serie successiva è uno scarto allora non deve essere generato
                bScartaUnita = False

        End Select

        ' se la serie è di tipo "PTD" questo punto NON deve essere generato
        Select Case strTipoSE

            ' These current section types always suppress the point and override the downstream
            ' result, so this Select must run after the first one.
            Case "S", "DB", "WTE", "FR", "PTD", "PTDF", "RT", "RTCF", "RTC"

                bScartaUnita = False

        End Select

        If bScartaUnita = False Then

            Return bScartaUnita
        Else
            Select Case strCommand.ToLower
                Case "test"
                    Return True
                Case "value"
                    If bIsInletVf = True OrElse Extra_WillAddInletGuard() Then
                        Return "1;4"
                    End If

                    ' No return here: 7 falls through to the final Return.
                    intRetVal = 7
                Case "check"
                    ' When these conditions fail, intRetVal is still 0, so "check" returns 0
                    ' rather than False.
                    If bIsInletVf = False And intRevOutput <> 7 Then

                        If Extra_WillAddInletGuard() Then
                            ' il check è già implicito dentro la funzione
                        Else
                            Return True

                        End If

                    End If


                Case Else
                    ' se non ci sono condizioni per creare l'inletguard 
                    intRetVal = 0
            End Select

        End If

        Return intRetVal

    End Function
    ''' <summary>
    ''' Returns True only for the current F or FTH section combinations below, with VF next or two
    ''' sections ahead. If there is no next section, it returns False.
    ''' </summary>
    Public Function Extra_WillAddInletGuard() As Boolean

        Dim bWillAdd As Boolean = False

        If O.ExecuteString("{MI:NEXTSE}") = "" Then Return bWillAdd

        ' CASO 1 unita successiva terminale VF

        If O.GetValue("UN.SE+1.OUT.classkz") = "VF" Then

            If O.GetValue("SE.OUT.classkz") = "F" AndAlso O.GetValue("SE.CO1.OUT.classkz") = "CFH" Then
                bWillAdd = True
            End If

            If O.GetValue("SE.OUT.classkz") = "F" AndAlso O.GetValue("SE.CO1.OUT.classkz") = "CFT" Then
                If O.GetValue("SE.CO1.OUT.fhnd") = "1" Then bWillAdd = True
            End If

            If O.GetValue("UN.SE.OUT.classkz") = "FTH" Then
                If O.GetValue("SE.CO2.OUT.fhnd") = "1" Then
                    bWillAdd = True
                End If
            End If

        End If

        ' CASO 2 unita successiva terminale VR

        If O.GetValue("UN.SE+2.OUT.classkz") <> "?" Then

            If O.GetValue("UN.SE+2.OUT.classkz") = "VF" And (O.GetValue("UN.SE+1.OUT.classkz") = "L" Or
           O.GetValue("UN.SE+1.OUT.classkz") = "UM") Then

                If O.GetValue("SE.OUT.classkz") = "F" AndAlso O.GetValue("SE.CO1.OUT.classkz") = "CFH" Then
                    bWillAdd = True
                End If

                If O.GetValue("SE.OUT.classkz") = "F" AndAlso O.GetValue("SE.CO1.OUT.classkz") = "CFT" Then
                    bWillAdd = True
                End If

                If O.GetValue("SE.OUT.classkz") = "FTH" Then
                    If O.GetValue("SE.CO2.OUT.fhnd") = "1" Then
                        bWillAdd = True
                    End If
                End If

            End If

        End If

        Return bWillAdd

    End Function
    ''' <summary>
    ''' The filter "QTA" returns the piece count and "PESO" returns the weight. Any other filter
    ''' returns -1. Truck dimensions are used unless the unit is a container.
    ''' </summary>
    Public Function FA_Extra_C_Rec(oArg As Object)

        Dim intRetVal As Integer = -1
        Dim _output As Integer = 0
        Dim _qta As Integer = 0
        Dim _peso As Integer = 0
        Dim _altezza As Integer = 0
        Dim _profo As Integer = 0
        Dim _width As Integer = 0
        Dim _filtro As String = String.Empty
        Dim _tipoContainer As String = String.Empty
        Dim _sm As Boolean = False
        Dim _ptuk As Integer = 0
        Dim _rotdn As Integer = 0

        Dim _profCtr As Integer = CInt(VarGlobali_.VarGlob.Camion.Profondità)
        Dim _altCtr As Integer = CInt(VarGlobali_.VarGlob.Camion.Altezza)

        ' leggo filtro in ingresso al comando 
        _filtro = oArg.Item(1).ToString.ToUpper

        'verifico se ho un unita container o no
        _tipoContainer = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;CONTAINER}")

        ' definisco le grandezze dello spazio 

        _altezza = O.GetValue("SE.OUT.height")

        _sm = O.ExecuteString("{MI:LISTTEST;SE.SC;OUT.classkz;SSP}")
        _output = FA_I_BFRAMETYPE("A", 0)

        _peso = O.GetValue("SE.CO1.OUT.weight")
        _width = O.GetValue("SE.OUT.length")
        _profo = O.GetValue("SE.OUT.width")

        If O.GetValue("SE.CO1.OUT.classkz") = "CPT" Then
            _ptuk = O.GetValue("SE.CO1.OUT.ptuk")
        End If

        If O.GetValue("SE.CO1.OUT.classkz") = "CRT" Then
            _rotdn = O.GetValue("SE.CO1.OUT.rotdm")
        End If


        If _tipoContainer = "1" Then

            _altCtr = VarGlobali_.VarGlob.Container.Altezza
            _profCtr = VarGlobali_.VarGlob.Container.Profondità

        End If

        ' Example: height 2300 + frame 100 + 120 = 2520. Against an available height of 2500, this
        ' triggers the split logic.
        If _altezza + _output + 120 > _altCtr Then

            ' se il canale è proibitivo piego in due il peso in arrivo
            If O.GetValue("SE.CO1.OUT.classkz") = "CPT" Then


                ' If either plan dimension is below the depth, the weight is not halved. The count
                ' becomes 1 only when ptuk exceeds 1400, otherwise it stays 0.
                If _width < _profCtr Or _profo < _profCtr Then
                    If _ptuk > 1400 Then _qta = 1
                Else
                    ' serie CP tradizionale nessuna chec toran mappa 
                    _qta = 2
                    ' Assigning to Integer rounds half to even: 1001 / 2 = 500.5 gives 500, and
                    ' 1003 / 2 = 501.5 gives 502.
                    _peso = _peso / 2
                End If

                ' serie CR verifico il valore di mm che si sporgono
            ElseIf O.GetValue("SE.CO1.OUT.classkz") = "CRT" Then
                If _sm = True Then
                    If _rotdn < _altCtr Then
                        ' Example: rotdm 800, height 2000, frame 100, limit 2500. 400 + 2000 + 100
                        ' + 120 = 2620 > 2500, so the count is 1.
                        If _rotdn / 2 + _altezza + _output + 120 > _altCtr Then
                            _qta = 1
                        End If
                    End If
                End If


            End If

        End If

        Select Case _filtro

            Case "QTA"
                intRetVal = _qta
            Case "PESO"
                intRetVal = _peso
            Case Else
                intRetVal = -1
        End Select

        Return intRetVal

    End Function
    ''' <summary>
    ''' Returns "distance;80;80". The space is intwidth - 80, less another 200 when apos = 1. The
    ''' distance is intwidth minus the list step strictly below the space. Example: intwidth 1200
    ''' gives space 1120, which lies between 1080 and 1240, so the result is "120;80;80". A space
    ''' exactly on a step, below 120 or above 3160 keeps "180".
    ''' </summary>
    Public Function FA_DistRicJS(oArg As Object)

        Dim strRetval As String = "180"
        Dim _intWidth As Integer = 0
        Dim bIscappafand As Boolean = False
        Dim _interspFan As Integer = 0

        _intWidth = O.GetValue("SE.OUT.intwidth")

        _interspFan = _intWidth - 80

        If O.GetValue("SC.INP.apos") = "1" Then
            _interspFan = _interspFan - 200
        End If

        Dim _lstInteraxis As New List(Of Integer)

        ' Steps of 160 from 120 to 3160. The search needs them in ascending order.
        _lstInteraxis.AddRange(New Integer() {120, 280, 440, 600, 760, 920, 1080, 1240, 1400,
          1560, 1720, 1880, 2040, 2200, 2360, 2520, 2680, 2840, 3000, 3160})

        For i = 0 To _lstInteraxis.Count - 1

            ' The last step has no upper neighbour, so it can only serve as a bound.
            If i + 1 = _lstInteraxis.Count Then Exit For
            If _interspFan > _lstInteraxis(i) And _interspFan < _lstInteraxis(i + 1) Then

                ' The subtraction turns the list value back into a number, and the result is
                ' stored as text.
                strRetval = _intWidth - _lstInteraxis(i).ToString

                Exit For

            End If

        Next

        strRetval = strRetval & ";80;80"

        Return strRetval

    End Function

    ''' <summary>
    ''' True means the joint distance differs from intwidth minus the SC width, so the joint range
    ''' does not cover it.
    ''' </summary>
    Public Function FA_CheckDepthJsRic(oArg) As Object


        Dim bRetVal As Boolean = False
        Dim _strValue As String = String.Empty

        _strValue = FA_DistRicJS(oArg)

        Dim IntWidJs As Integer = CInt(O.GetValue("SE.OUT.intwidth"))
        Dim intWidcontr As Integer = CInt(O.GetValue("SC.OUT.width"))

        _strValue = StringEx.Split(_strValue, ";", False)(0)

        If CDbl(_strValue) <> IntWidJs - intWidcontr Then

            bRetVal = True ' errore perchè non coperto dal range della giunta

        End If

        Return bRetVal

    End Function
    ''' <summary>
    ''' Argument 1 is the prefix whose width and height, in mm, are read. Argument 2 is "airflow" or
    ''' "velocity". "velocity" writes prefix.OUT.velo and returns 0. Any other value sets the
    ''' command to "/ERRORE" and returns 0.
    ''' </summary>
    Public Function FA_CorrectFanDataOPandJS(oArg)

        Dim dblRetval As Double = 0
        Dim _airflow As Double = 0
        Dim _width As Double = 0
        Dim _height As Double = 0
        Dim _velocita As Double = 0
        Dim _fqta As Double = 0

        Dim _unitQTa As Double = 0

        Dim _SensWidHei As String = oArg.item(1)
        Dim _out As String = oArg.item(2)

        ' verifico se la mia unita corrente è una VR visto che la frequenza qto viene messa sul rete

        If O.GetValue("SE.OUT.classkz") = "VR" Then
            ' For VR sections the fan count is fqta × rqta.
            _fqta = O.GetValue("SE.CO1.INP.fqta") * O.GetValue("SE.CO1.INP.rqta")
        Else
            _fqta = O.GetValue("SE.CO1.OUT.fqtat")
        End If


        _width = O.GetValue(_SensWidHei & ".OUT.width") / 1000
        _height = O.GetValue(_SensWidHei & ".OUT.height") / 1000
        Dim _strTest As String = CStr(O.GetValue("SE.CO1.INP.airflow"))

        ' leggo la portata dal fan e se non c'è il dato richiamo la portata standard 

        Select Case _strTest
            ' A zero, empty or "?" fan airflow falls back to the unit airflow.
            Case "0", "", "?"
                _airflow = O.GetValue("UN.airflow")
            Case Else
                ' caltculate value 
                _airflow = O.GetValue("SE.CO1.INP.airflow")
        End Select

        ' leggo lo switch del fan se =1 allora è in frequenza 

        If O.GetValue("SE.CO1.INP.pmode") = "1" Then
            ' Example: 10000 m³/h over 3 fans gives 3333 per fan. A zero count gives Infinity, not
            ' an exception.
            _unitQTa = Math.Round(_airflow / _fqta, 0)

        Else
            _unitQTa = _airflow
        End If

        ' calcolo la velocita Sellare

        _velocita = Math.Round(((_unitQTa / 3600) / _width / _height), 2)

        ' switch per capire cosa vuole restituire

        Select Case _out.ToLower
            Case "airflow"
                dblRetval = _unitQTa

            Case "velocity"
                O.SetValue(_SensWidHei & ".OUT.velo") = _velocita

            Case Else
                oArg.Command = "/ERRORE"
        End Select

        Return dblRetval

    End Function

    ''' <summary>
    ''' True for every section except VF and VR.
    ''' </summary>
    Public Function FA_VForVRsection(oArg)

        Dim bRetval As Boolean = False
        Dim _testo As String = O.GetValue("SE.OUT.classkz")

        Select Case _testo

            Case "VF", "VR"
                bRetval = False
            Case Else
                bRetval = True

        End Select

        Return bRetval

    End Function
    ' funzione che richiama il ricalcolo forzato 
    Public Sub FA_ReCalculate(oArg)
        Dim strCommand As String = oArg.item(1)
        Dim strQtaAgg As String = oArg.item(2)

        ' strQtaAgg must be integer text, or CInt throws.
        O.SetCalcFlagToCalc(strCommand, CInt(strQtaAgg))

    End Sub
    Public Function FA_Prod_AssiemeBA(oArg) As String

        ' controllo formato uscita B 
        ' 01000000@F3#3000@F4#1000X500X18@F5#1@F6#15@F7#15@F8#0.0@F9#0@F10#02500x50x18@F11#25x25x3@F13#25@F14#40x40@F15#76x76@F16#S235JR@F18#08BAR@F19#SEMPLICE@F20#373@F21#01500000@F23#958865.65@F24#NN-01gr@F25#12R-P-4135-118@F26#12R-P-4135-118


        Dim strRetVal As String = String.Empty


        '@F1#

        strRetVal = strRetVal & "@F1#" & O.ExecuteString("{SE.CO1.INP.wtid,FT}")


        '@F2#

        strRetVal = strRetVal & "@F2#" & O.ExecuteString("{M:FA_ParametriBA;FUNZ}")

        '@F3#

        strRetVal = strRetVal & "@F3#" & O.ExecuteString("{SE.CO1.INP.matid2,FT}") & O.ExecuteString("{M:FA_ParametriBA;SPESSTUBI}")

        '@F4#


        strRetVal = strRetVal & "@F4#" & O.ExecuteString("{SE.CO1.INP.matid1,FT}") & "-_" & O.ExecuteString("{M:FA_DatiBatteria;TIPOALETTA}")

        ' '@F5#1@

        strRetVal = strRetVal & "@F5#" & O.GetValue("SE.CO1.OUT.rlg")

        '@F6#15

        strRetVal = strRetVal & "@F6#" & O.GetValue("SE.CO1.OUT.rows")

        '@F7#15

        strRetVal = strRetVal & "@F7#" & O.GetValue("SE.CO1.OUT.width")


        '@F8#0.0

        strRetVal = strRetVal & "@F8#" & O.ExecuteString("{SE.CO1.OUT.lma,0.0}")


        ' @F9#0
        strRetVal = strRetVal & "@F9#" & O.GetValue("SE.CO1.OUT.circ")

        '@F10#02500x50x18

        strRetVal = strRetVal & "@F10#" & O.ExecuteString("{SE.CO1.INP.matid3,FT}")


        ''@F11#25x25x3

        strRetVal = strRetVal & "@F11#" & O.ExecuteString("{SE.CO1.INP.matid4,FT}")

        '@F13#25

        strRetVal = strRetVal & "@F13#" & O.ExecuteString("{M:FA_ParametriBA;SPESSALE}")

        '@F14#40x40

        strRetVal = strRetVal & "@F14#" & O.ExecuteString("{SE.CO1.OUT.consizein,FT}")

        '@F15#76x76

        strRetVal = strRetVal & "@F15#" & O.ExecuteString("{SE.CO1.OUT.consizeout,FT}")

        '@F16#S235JR
        strRetVal = strRetVal & "@F16#" & O.ExecuteString("{M:FA_MatGuide;}")

        ''@F18#08BAR
        strRetVal = strRetVal & "@F18#" & "08BAR"

        '@F19#SEMPLICE
        strRetVal = strRetVal & "@F19#" & O.ExecuteString("{MI:SECONDIR}")

        ''@F20#373
        strRetVal = strRetVal & "@F20#" & O.ExecuteString("{M:FA_SPLIT;" & O.GetValue("SE.CO1.OUT.distyp") & ";x;1}")

        ''@F21#01500000
        strRetVal = strRetVal & "@F21#" & O.ExecuteString("{SE.CO1.INP.wtid,FT}")


        ''@F23#958865.65
        strRetVal = strRetVal & "@F23#" & O.GetValue("SE.CO1.OUT.saqta")

        ''@F24#NN-01gr

        strRetVal = strRetVal & "@F24#" & O.ExecuteString("{M:FA_ParametriBA;FUNZ}") & "-" & O.ExecuteString("{SE.CO1.INP.REFID,FT}")

        ''@F25#12R-P-4135-118
        strRetVal = strRetVal & "@F25#" & O.ExecuteString("{M:FA_DatiBatteria;HCI}")


        ''@F26#12R-P-4135-118
        strRetVal = strRetVal & "@F26#" & O.ExecuteString("{M:FA_DatiBatteria;HCS}")


        Return strRetVal

    End Function
End Class
