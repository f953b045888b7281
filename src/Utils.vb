''' <summary>
''' Tests configuration strings made of comma-separated keys. TestCfg looks for one key in a
''' configuration whose split form is cached in shared fields between calls. IsCfgDif compares an
''' old and a new key list over a chosen set of keys.
''' </summary>
Friend Class Utils
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'GESTIONE CONFIGURAZIONI MODIFICATE
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private Shared oldConfig As String
    Private Shared arrConfig() As String

    Public Shared Function TestCfg(ByVal sConfig As String, ByVal sKey As String) As Boolean
        ' Re-splits only when the string changes or the cache is empty. Nothing compares equal to
        ' "", so the first call always splits. Example: "A,B,C" with key "B" returns True.
        If oldConfig <> sConfig Or oldConfig = "" Then
            arrConfig = Split(sConfig, ",")
            oldConfig = sConfig
        End If
        Dim iCnt As Integer
        For iCnt = 0 To UBound(arrConfig)
            If arrConfig(iCnt) = sKey Then Return True
        Next iCnt
        Return False
    End Function

    Public Shared Function IsCfgDif(ByVal sBase As String, ByVal sNewCfg As String, ByVal sOldCfg As String, ByVal sCompare As String) As Boolean
        ' sOldCfg is expected as "base|keys". A different base counts as a difference, and a
        ' string without "|" throws at arrConfig(1).
        Dim arrConfig() As String = Split(sOldCfg, "|")
        Dim iCnt As Integer

        If sBase <> arrConfig(0) Then Return True ' test sulla base ( sezione )
        Dim cnt As Integer
        Dim arrAnte() As String = Split(arrConfig(1), ",") 'cfg bm
        Dim arrNext() As String = Split(sNewCfg, ",") 'cfg new
        Dim arrGUID() As String = Split(sCompare, ",") 'config fin
        Dim bCompare As Integer
        For iCnt = 0 To UBound(arrGUID) 'giro x config bm-nv
            bCompare = 0
            For cnt = 0 To UBound(arrAnte)
                If arrAnte(cnt) = arrGUID(iCnt) Then
                    bCompare += 1
                    Exit For
                End If
            Next
            For cnt = 0 To UBound(arrNext)
                If arrNext(cnt) = arrGUID(iCnt) Then
                    bCompare += 1
                    Exit For
                End If
            Next
            ' A count of 1 means the key appears in exactly one of the two lists. Example: old
            ' "S1|a,b", new "a,c" and compare "a,b" return True because of b.
            If bCompare = 1 Then Return True
        Next iCnt
        Return False
    End Function
End Class
