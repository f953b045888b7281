' Stand-in for the host program's helper library airCalcMacroWrapper, which the air-handling-unit
' configurator hands to the macro. It is not a rebuild of the host: it holds the host data it was
' given (values, host function answers, tables and lists, prices, weights and times) and answers
' the calls that SELLENIX makes from that data. LoadData reads the plain text host data file that
' the README describes.

Namespace airCalcMacroWrapper

    ''' <summary>The argument object that the host passes with a macro command.</summary>
    Public Class CMacroArgs
        Private ReadOnly mItems As New List(Of Object)

        Public Sub New(ByVal ParamArray items() As Object)
            mItems.AddRange(items)
        End Sub

        ''' <summary>The answer the command gives back to the host ("/OK", "/OK /END", "/ERRORE").</summary>
        Public Property Command As String = ""

        ''' <summary>Argument i, counted from 1; an argument past the last is Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                If i < 1 OrElse i > mItems.Count Then Return Nothing
                Return mItems(i - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property
    End Class

    Public Class CAclMkrHelper
        Friend Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Public ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Functions As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Prices As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Weights As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Times As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Tables As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Keys written through SetValue, in the order of their first write.</summary>
        Public ReadOnly Changed As New List(Of String)
        ''' <summary>Calls of SetCalcFlagToCalc and errors added, as text.</summary>
        Public ReadOnly CalcFlags As New List(Of String)
        Public ReadOnly Errors As New List(Of String)
        ''' <summary>The loaded macro (CMain), which ExecuteString's {M:...} runs.</summary>
        Public Property Macro As Object
        Private mUtilRs As ADODB.Recordset
        Private ReadOnly mMkr As CMkr

        Public Sub New()
            mMkr = New CMkr(Me)
        End Sub

#Region " host data file "
        ''' <summary>
        ''' Reads a host data file: sections [values], [functions], [prices], [kg], [times] of
        ''' KEY = VALUE lines, and [table NAME] sections whose first line names the columns and
        ''' whose other lines are rows, separated by ';' (a cell in double quotes may hold ';').
        ''' Lines starting with # are comments.
        ''' </summary>
        Public Sub LoadData(ByVal sPath As String)
            Dim sSection As String = ""
            Dim oTable As DataTable = Nothing
            Dim aRows As New List(Of String())
            For Each sRaw As String In File.ReadAllLines(sPath)
                Dim sLine As String = sRaw.Trim
                If sLine = "" OrElse sLine.StartsWith("#") Then Continue For
                If sLine.StartsWith("[") AndAlso sLine.EndsWith("]") Then
                    If oTable IsNot Nothing Then FillTable(oTable, aRows)
                    oTable = Nothing
                    sSection = sLine.Substring(1, sLine.Length - 2).Trim
                    If sSection.ToLowerInvariant.StartsWith("table ") Then
                        oTable = New DataTable(sSection.Substring(6).Trim)
                        Tables(oTable.TableName) = oTable
                        aRows.Clear()
                    End If
                    Continue For
                End If
                If oTable IsNot Nothing Then
                    aRows.Add(Regex.Split(sRaw, ";(?=(?:[^""]*""[^""]*"")*[^""]*$)").Select(Function(s) s.Trim.Trim(""""c)).ToArray)
                    Continue For
                End If
                Dim iEq As Integer = sLine.IndexOf("="c)
                If iEq < 0 Then Throw New FormatException("No '=' in line: " & sLine)
                Dim sKey As String = sLine.Substring(0, iEq).Trim
                Dim sVal As String = sLine.Substring(iEq + 1).Trim
                Select Case sSection.ToLowerInvariant
                    Case "values" : Values(sKey) = ParseValue(sVal)
                    Case "functions" : Functions(sKey) = ParseValue(sVal)
                    Case "prices" : Prices(sKey) = ToVal(sVal)
                    Case "kg" : Weights(sKey) = ToVal(sVal)
                    Case "times" : Times(sKey) = ToVal(sVal)
                    Case "resources" : Resources(sKey) = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(sPath)), sVal)
                    Case Else : Throw New FormatException("Unknown section: " & sSection)
                End Select
            Next
            If oTable IsNot Nothing Then FillTable(oTable, aRows)
        End Sub

        ''' <summary>A number as a Double; any other text, or text in double quotes, as a String.</summary>
        Private Shared Function ParseValue(ByVal sVal As String) As Object
            Dim d As Double
            If sVal.Length >= 2 AndAlso sVal.StartsWith("""") AndAlso sVal.EndsWith("""") Then Return sVal.Substring(1, sVal.Length - 2)
            If Double.TryParse(sVal, NumberStyles.Float, Inv, d) Then Return d
            Return sVal
        End Function

        ''' <summary>A column is numeric when all its non-empty cells are numbers, else text.</summary>
        Private Shared Sub FillTable(ByVal oTable As DataTable, ByVal aRows As List(Of String()))
            If aRows.Count = 0 Then Return
            Dim aHead() As String = aRows(0)
            For c As Integer = 0 To aHead.Length - 1
                Dim iCol As Integer = c
                Dim bNum As Boolean = aRows.Skip(1).All(Function(r) iCol >= r.Length OrElse r(iCol) = "" OrElse Double.TryParse(r(iCol), NumberStyles.Float, Inv, Nothing))
                oTable.Columns.Add(aHead(c), If(bNum, GetType(Double), GetType(String)))
            Next
            For Each r As String() In aRows.Skip(1)
                Dim oRow As DataRow = oTable.NewRow
                For c As Integer = 0 To Math.Min(r.Length, aHead.Length) - 1
                    If r(c) = "" Then
                        oRow(c) = DBNull.Value
                    ElseIf oTable.Columns(c).DataType Is GetType(Double) Then
                        oRow(c) = Double.Parse(r(c), Inv)
                    Else
                        oRow(c) = r(c)
                    End If
                Next
                oTable.Rows.Add(oRow)
            Next
        End Sub
#End Region

#Region " values "
        ''' <summary>
        ''' A value of the store (the key without surrounding blanks or braces). A key it lacks
        ''' reads "" when other fields of its object are there, else "?", the host's answer for a
        ''' field of a unit, section or accessory that doesn't exist, as the callers test for.
        ''' </summary>
        Public Function GetValue(ByVal sKey As String) As Object
            Dim oVal As Object = Nothing
            sKey = sKey.Trim.TrimStart("{"c).TrimEnd("}"c).Trim
            If Values.TryGetValue(sKey, oVal) Then Return oVal
            ' A field that the store lacks is empty when its object (the key up to its last dot) has
            ' other fields, else the object doesn't exist. An id (AC.85) is an object itself.
            Dim iDot As Integer = sKey.LastIndexOf("."c)
            If IsNumeric(sKey.Substring(iDot + 1)) Then iDot = sKey.Length
            If iDot > 0 AndAlso Values.Keys.Any(Function(k) k.StartsWith(sKey.Substring(0, iDot) & ".", StringComparison.OrdinalIgnoreCase)) Then Return ""
            Return "?"
        End Function

        ''' <summary>The value as the host shows it, as text.</summary>
        Public Function GetValueF(ByVal sKey As String) As String
            Return ToStr(GetValue(sKey))
        End Function

        Public Property SetValue(ByVal sKey As String) As Object
            Get
                Return GetValue(sKey)
            End Get
            Set(ByVal value As Object)
                If Not Changed.Contains(sKey, StringComparer.OrdinalIgnoreCase) Then Changed.Add(sKey)
                Values(sKey) = value
            End Set
        End Property
#End Region

#Region " host functions and macro commands "
        ''' <summary>
        ''' Replaces each {...} of the text: {M:NAME;a;b} runs the macro's command NAME, {MI:NAME;a}
        ''' is the host function NAME, {KEY} or {KEY,FORMAT} a value. A text that is one such
        ''' token gives the result itself.
        ''' </summary>
        Public Function ExecuteString(ByVal sText As String) As Object
            ' Inner tokens first: {MI:LOOKUP;F;T;ID={KEY}} resolves {KEY}, then the function.
            Do
                Dim oTokens As MatchCollection = Regex.Matches(sText, "\{([^{}]*)\}")
                If oTokens.Count = 0 Then Return sText
                If oTokens.Count = 1 AndAlso oTokens(0).Length = sText.Length Then Return Token(oTokens(0).Groups(1).Value)
                sText = Regex.Replace(sText, "\{([^{}]*)\}", Function(m) ToStr(Token(m.Groups(1).Value)))
            Loop
        End Function

        Private Function Token(ByVal sToken As String) As Object
            Dim aParts() As String = sToken.Split(";"c)
            Dim aArgs() As Object = aParts.Skip(1).Cast(Of Object).ToArray
            If aParts(0).StartsWith("M:", StringComparison.OrdinalIgnoreCase) Then
                Dim bFound As Boolean = False
                Dim oResult As Object = Macro.Execute(aParts(0).Substring(2), New CMacroArgs(aArgs), bFound)
                If Not bFound Then Throw New MissingMemberException("Macro command not found: " & aParts(0).Substring(2))
                Return oResult
            ElseIf aParts(0).StartsWith("MI:", StringComparison.OrdinalIgnoreCase) Then
                Return Execute(aParts(0).Substring(3).Trim, aArgs)
            End If
            Dim aKey() As String = sToken.Split(","c)
            Return GetValue(aKey(0).Trim)
        End Function

        ''' <summary>
        ''' A host function. LISTTEST (list, field, value: 1 when an item of the list has the value,
        ''' else 0) and LOOKUP (field, table, condition) read the host's tables; any other is answered
        ''' from [functions]: the entry NAME;arg1;arg2... with all the arguments, then with fewer,
        ''' then NAME alone; an unknown function gives "".
        ''' </summary>
        Public Function Execute(ByVal sName As String, ByVal ParamArray aArgs() As Object) As Object
            Select Case sName.ToUpperInvariant
                Case "LISTTEST"
                    If aArgs.Length = 3 Then Return If(ListTest(ToStr(aArgs(0)), ToStr(aArgs(1)), aArgs(2)), 1, 0)
                Case "LOOKUP"
                    If aArgs.Length = 3 Then Return Lookup(ToStr(aArgs(0)), ToStr(aArgs(1)), ToStr(aArgs(2)))
            End Select
            For n As Integer = aArgs.Length To 0 Step -1
                Dim sKey As String = String.Join(";", {sName}.Concat(aArgs.Take(n).Select(Function(a) ToStr(a))))
                Dim oVal As Object = Nothing
                If Functions.TryGetValue(sKey, oVal) Then Return oVal
            Next
            Return ""
        End Function

        Public Function ExecuteIntern(ByVal sName As String) As Object
            Return Execute(sName)
        End Function

        ''' <summary>The active id of a collection (SE, CO, DS...), the host function GETACTID.</summary>
        Public Function GETACTID(ByVal sCollection As String) As Object
            Return Execute("GETACTID", sCollection)
        End Function

        ''' <summary>The host translates texts into the user's language; here every text stays as it is.</summary>
        Public Function Translate(ByVal sText As String, Optional ByVal bFromClass As Boolean = False) As String
            Return sText
        End Function

        ''' <summary>A host expression: its {...} tokens resolved; a number as a number.</summary>
        Public Function ExecuteSingleLine(ByVal oExpression As Object) As Object
            Dim oResult As Object = ExecuteString(ToStr(oExpression))
            If TypeOf oResult Is String AndAlso IsNumeric(oResult) Then Return ToVal(oResult)
            Return oResult
        End Function

        ''' <summary>The script builder for the host's model changes (accessories, rooms).</summary>
        Public ReadOnly Property Scrp As New CScript

        ''' <summary>Scripts handed to the host, in order; the host runs them without error.</summary>
        Public ReadOnly Scripts As New List(Of String)

        Public Function ExecuteScript(ByVal sScript As String) As Boolean
            Scripts.Add(sScript)
            Return True
        End Function

        ''' <summary>Asks the host to recalculate; True would mean errors, and the stand-in has none.</summary>
        Public Function CalculateEx(ByVal sCollection As String, ByVal iId As Integer, ByVal sMode As String) As Boolean
            CalcFlags.Add("calculate " & sCollection & " " & iId & " " & sMode)
            Return False
        End Function

        Public Function LoadCodGenScriptLines(ByVal oName As Object, ByVal oKind As Object) As Object
            Return Execute("LoadCodGenScriptLines", oName, oKind)
        End Function

        ''' <summary>Files that the host keeps as resources: [resources] NAME = path, beside the data file.</summary>
        Public ReadOnly Resources As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Function GetResourceFileFromMemory(ByVal sName As String) As Byte()
            Dim sPath As String = Nothing
            If Not Resources.TryGetValue(sName, sPath) Then Return Nothing
            Return File.ReadAllBytes(sPath)
        End Function

        Public Sub SetCalcFlagToCalc(ByVal sCollection As String, Optional ByVal oId As Object = Nothing)
            CalcFlags.Add(sCollection & If(oId Is Nothing, "", " " & ToStr(oId)))
        End Sub

        Public Sub AddError(ByVal sCollection As String, ByVal iLevel As Integer, ByVal sMessage As String, Optional ByVal sTitle As String = "")
            Errors.Add(sCollection & ": " & sTitle & " " & sMessage)
        End Sub

        Public Sub ShowErrors()
            For Each sError As String In Errors
                Console.WriteLine("host error: " & sError)
            Next
        End Sub

        Public Sub ClearErrors()
            Errors.Clear()
        End Sub

        Public ReadOnly Property UserLevel As Integer
            Get
                Return CInt(ToVal(GetValue("USER.Level")))
            End Get
        End Property

        Public ReadOnly Property UserID As Object
            Get
                Return GetValue("USER.ID")
            End Get
        End Property

        Public ReadOnly Property UserRID As Object
            Get
                Return GetValue("USER.RID")
            End Get
        End Property

        Public ReadOnly Property Mkr As CMkr
            Get
                Return mMkr
            End Get
        End Property

        ''' <summary>The host's general helper; SELLENIX reaches no member of it.</summary>
        Public ReadOnly Property Hlp As Object
            Get
                Return Nothing
            End Get
        End Property
#End Region

#Region " tables, lists, prices "
        Public Function Table(ByVal sName As String) As DataTable
            Dim oTable As DataTable = Nothing
            If Not Tables.TryGetValue(sName, oTable) Then Throw New ArgumentException("The host has no table " & sName)
            Return oTable
        End Function

        ''' <summary>
        ''' Field of the first row of the table that meets the condition (its texts quoted with " or
        ''' '); "" when none does.
        ''' </summary>
        Public Function Lookup(ByVal sField As String, ByVal sTable As String, ByVal sWhere As String) As Object
            Dim aRows() As DataRow = Table(sTable).Select(sWhere.Replace(""""c, "'"c))
            If aRows.Length = 0 Then Return ""
            Return aRows(0)(sField)
        End Function

        ''' <summary>Id (first column) of the first item of a list whose field holds the value; 0 when none (or no such list or field).</summary>
        Public Function ListID(ByVal sList As String, ByVal sField As String, ByVal oValue As Object) As Integer
            Dim oTable As DataTable = Nothing
            sField = sField.Trim
            If Not Tables.TryGetValue(sList, oTable) OrElse Not oTable.Columns.Contains(sField) Then Return 0
            ' An id list's member (an Enum) stands for its number.
            If TypeOf oValue Is [Enum] Then oValue = Convert.ToInt64(oValue)
            For Each oRow As DataRow In oTable.Rows
                If String.Equals(ToStr(oRow(sField)), ToStr(oValue), StringComparison.OrdinalIgnoreCase) Then Return CInt(oRow(0))
            Next
            Return 0
        End Function

        Public Function ListTest(ByVal sList As String, ByVal sField As String, ByVal oValue As Object) As Boolean
            Return ListID(sList, sField, oValue) <> 0
        End Function

        ''' <summary>The recordset the host hands to a selection macro: the table RECORDSET, the same object each call.</summary>
        Public Function GetUtilRecordset() As ADODB.Recordset
            If mUtilRs Is Nothing Then mUtilRs = New ADODB.Recordset(Table("RECORDSET"))
            Return mUtilRs
        End Function

        Public Function GetPrice(ByVal sCode As String, ByRef dPrice As Object) As Boolean
            Return Find(Prices, sCode, dPrice)
        End Function

        Public Function GetKg(ByVal sCode As String, ByRef dKg As Object) As Boolean
            Return Find(Weights, sCode, dKg)
        End Function

        Public Function GetTime(ByVal sCode As String, ByRef dTime As Object) As Boolean
            Return Find(Times, sCode, dTime)
        End Function

        Private Shared Function Find(ByVal oDict As Dictionary(Of String, Double), ByVal sCode As String, ByRef oValue As Object) As Boolean
            Dim dValue As Double
            If sCode Is Nothing OrElse Not oDict.TryGetValue(sCode, dValue) Then Return False
            oValue = dValue
            Return True
        End Function
#End Region

#Region " conversions "
        ''' <summary>A number from a value; text is read with '.' or ',' as decimal sign, anything else gives 0.</summary>
        Public Function ToVal(ByVal oValue As Object) As Double
            If oValue Is Nothing OrElse IsDBNull(oValue) Then Return 0
            If TypeOf oValue Is Boolean Then Return If(CBool(oValue), 1, 0)
            If Not TypeOf oValue Is String Then
                Try
                    Return Convert.ToDouble(oValue, Inv)
                Catch ex As Exception
                    Return 0
                End Try
            End If
            Dim d As Double
            If Double.TryParse(CStr(oValue).Trim.Replace(","c, "."c), NumberStyles.Float, Inv, d) Then Return d
            Return 0
        End Function

        Public Function ToStr(ByVal oValue As Object) As String
            If oValue Is Nothing OrElse IsDBNull(oValue) Then Return ""
            Return Convert.ToString(oValue, Inv)
        End Function

        ''' <summary>Rounds to the decimals, going up from the given fraction: 0.5 rounds half up, 0.9 up from 0.1.</summary>
        Public Function ToRound(ByVal oValue As Object, ByVal iDecimals As Integer, ByVal dUpFrom As Double) As Double
            Dim dScale As Double = Math.Pow(10, iDecimals)
            Return Math.Floor(Math.Round(ToVal(oValue) * dScale, 9) + dUpFrom) / dScale
        End Function

        Public Function ToFormat(ByVal oValue As Object, ByVal sFormat As String) As String
            Return ToVal(oValue).ToString(sFormat, Inv)
        End Function
#End Region
    End Class

    ''' <summary>Builds a host script line by line: accessories (AC) and rooms (RT) added and removed.</summary>
    Public Class CScript
        Private ReadOnly mLines As New List(Of String)

        Public Sub CPClear()
            mLines.Clear()
        End Sub

        Public Sub ACAdd(ByVal sOwner As String, ByVal iPropertyId As Integer, ByVal dQty As Double, ByVal sCode As String, Optional ByVal sText As String = "")
            mLines.Add(String.Join(";", "ACADD", sOwner, iPropertyId, dQty, sCode, sText))
        End Sub

        Public Sub ACRemove(ByVal sId As String)
            mLines.Add("ACREMOVE;" & sId)
        End Sub

        Public Sub RTAdd(ByVal sOwner As String, ByVal sKind As String, ByVal sSide As String, ByVal iProgram As Integer)
            mLines.Add(String.Join(";", "RTADD", sOwner, sKind, sSide, iProgram))
        End Sub

        Public Function CPGetScript() As String
            Return String.Join(vbCrLf, mLines)
        End Function
    End Class

    ''' <summary>The host's model access (O.Mkr): its collections and its database.</summary>
    Public Class CMkr
        Private ReadOnly mHost As CAclMkrHelper
        Private ReadOnly mMtu As CMtu

        Friend Sub New(ByVal host As CAclMkrHelper)
            mHost = host
            mMtu = New CMtu(host)
        End Sub

        Public ReadOnly Property Mtu As CMtu
            Get
                Return mMtu
            End Get
        End Property

        Public ReadOnly Property Mkr As CMkr
            Get
                Return Me
            End Get
        End Property

        ''' <summary>The host's languages: SystemLanguageID is the value SYS.LanguageID.</summary>
        Public ReadOnly Property TLng As CMkr
            Get
                Return Me
            End Get
        End Property

        Public Function SystemLanguageID() As Object
            Return mHost.GetValue("SYS.LanguageID")
        End Function

        ''' <summary>
        ''' Runs "SELECT fields FROM table [WHERE condition] [ORDER BY field]" on a host table and
        ''' gives the rows as a recordset.
        ''' </summary>
        Public Function OpenRs(ByVal sSql As String, Optional ByVal bReadOnly As Boolean = True) As ADODB.Recordset
            Dim m As Match = Regex.Match(sSql.Trim, "^SELECT\s+(?<f>.+?)\s+FROM\s+\[?(?<t>[\w.]+)\]?(\s+WHERE\s+(?<w>.+?))?(\s+ORDER\s+BY\s+(?<o>.+?))?\s*;?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Throw New ArgumentException("Unsupported query: " & sSql)
            Dim oSource As DataTable = mHost.Table(m.Groups("t").Value)
            Dim aRows() As DataRow = If(m.Groups("w").Success, oSource.Select(m.Groups("w").Value), oSource.Select())
            Dim oResult As DataTable = oSource.Clone
            For Each oRow As DataRow In aRows
                oResult.ImportRow(oRow)
            Next
            Dim oRs As New ADODB.Recordset(oResult)
            If m.Groups("o").Success Then oRs.Sort = m.Groups("o").Value
            Return oRs
        End Function
    End Class

    Public Class CMtu
        Private ReadOnly mHost As CAclMkrHelper

        Friend Sub New(ByVal host As CAclMkrHelper)
            mHost = host
        End Sub

        Public ReadOnly Property Helper As CMtu
            Get
                Return Me
            End Get
        End Property

        ''' <summary>The air position of a room unit, the host function RetrieveRTAirPos (supply or return).</summary>
        Public Function RetrieveRTAirPos(ByVal iIndex As Integer, ByVal bSupply As Boolean) As Object
            Return mHost.Execute("RetrieveRTAirPos", iIndex, bSupply)
        End Function

        ''' <summary>The ids of a collection (CO, SE, RT...), comma-separated: the first column of its table.</summary>
        Public Function GetCollectionIDsEx(ByVal sCollection As String) As String
            Dim oTable As DataTable = Nothing
            If Not mHost.Tables.TryGetValue(sCollection, oTable) Then Return ""
            Return String.Join(",", oTable.Rows.Cast(Of DataRow).Select(Function(r) mHost.ToStr(r(0))))
        End Function
    End Class
End Namespace
