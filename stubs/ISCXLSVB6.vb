' Stand-in for the ISCXLSVB6 workbook library (CXls, which drives Excel), which can't be had here.
' It hands the work on to the ClosedXML package: one workbook and one worksheet open at a time,
' cells read and written by address ("B2", or a range such as "B11:B29" to fill) or by row and
' column from 1. As in Excel, a text that starts with ' is stored as text without it, and any
' other text that reads as a number is stored as that number.

Namespace ISCXLSVB6
    Public Class CXls
        Private mBook As XLWorkbook
        Private mSheet As IXLWorksheet

        ''' <summary>Opens a workbook file and its worksheet by name; False when either can't be opened.</summary>
        Public Function OpenSheet(ByVal sPath As String, ByVal sSheet As String, Optional ByVal bReadOnly As Boolean = False, Optional ByVal sPassword As String = "") As Boolean
            CloseSheet()
            Try
                mBook = New XLWorkbook(sPath)
                Return OpenWorkSheet(sSheet)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Opens a workbook from its bytes and its worksheet by name.</summary>
        Public Function OpenSheetFromMem(ByVal aContent() As Byte, ByVal sSheet As String, Optional ByVal bReadOnly As Boolean = False) As Boolean
            CloseSheet()
            Try
                mBook = New XLWorkbook(New MemoryStream(aContent))
                Return OpenWorkSheet(sSheet)
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Function OpenWorkSheet(ByVal sSheet As String) As Boolean
            Return mBook.TryGetWorksheet(sSheet, mSheet)
        End Function

        Public Sub CreateExcel()
        End Sub

        ''' <summary>"NEW" makes an empty workbook; any other name opens that file.</summary>
        Public Function OpenWookBook(ByVal sPath As String, ByVal sPassword As String) As Boolean
            CloseSheet()
            If sPath.ToUpperInvariant = "NEW" Then
                mBook = New XLWorkbook
            Else
                mBook = New XLWorkbook(sPath)
            End If
            Return True
        End Function

        ''' <summary>Worksheet i from 1; a new workbook gets its first sheet here.</summary>
        Public Function OpenWorkSheetIndex(ByVal iIndex As Integer) As Boolean
            Do While mBook.Worksheets.Count < iIndex
                mBook.Worksheets.Add("Sheet" & (mBook.Worksheets.Count + 1))
            Loop
            mSheet = mBook.Worksheet(iIndex)
            Return True
        End Function

        Public Sub RenameWorkSheet(ByVal sName As String)
            mSheet.Name = sName
        End Sub

        Public Property Cell(ByVal sAddress As String) As Object
            Get
                Return ValueOf(mSheet.Cell(sAddress))
            End Get
            Set(ByVal value As Object)
                ' An empty value clears the range at once, as whole columns ("A:D") are a million rows.
                If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then mSheet.Range(sAddress).Clear(XLClearOptions.Contents) : Return
                For Each oCell As IXLCell In mSheet.Range(sAddress).Cells(False)
                    Store(oCell, value)
                Next
            End Set
        End Property

        Public Property CellIndex(ByVal iRow As Integer, ByVal iCol As Integer) As Object
            Get
                Return ValueOf(mSheet.Cell(iRow, iCol))
            End Get
            Set(ByVal value As Object)
                Store(mSheet.Cell(iRow, iCol), value)
            End Set
        End Property

        ''' <summary>The last row of the worksheet that holds a value, 0 for an empty one.</summary>
        Public ReadOnly Property LastRow As Integer
            Get
                Dim oRow As IXLRow = mSheet.LastRowUsed()
                Return If(oRow Is Nothing, 0, oRow.RowNumber)
            End Get
        End Property

        ''' <summary>A cell's value; a blank cell gives Nothing, as the workbook library's Empty.</summary>
        Private Shared Function ValueOf(ByVal oCell As IXLCell) As Object
            If oCell.IsEmpty() Then Return Nothing
            Return oCell.Value
        End Function

        Private Shared Sub Store(ByVal oCell As IXLCell, ByVal value As Object)
            Dim d As Double
            If value Is Nothing OrElse IsDBNull(value) Then
                oCell.Clear(XLClearOptions.Contents)
            ElseIf TypeOf value Is String Then
                Dim s As String = CStr(value)
                If s.StartsWith("'") Then
                    oCell.SetValue(s.Substring(1))
                ElseIf s.Trim <> "" AndAlso Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then
                    oCell.SetValue(d)
                Else
                    oCell.SetValue(s)
                End If
            ElseIf TypeOf value Is Boolean Then
                oCell.SetValue(CBool(value))
            ElseIf TypeOf value Is Date Then
                oCell.SetValue(CDate(value))
            Else
                oCell.SetValue(Convert.ToDouble(value, CultureInfo.InvariantCulture))
            End If
        End Sub

        ''' <summary>Saves the workbook to the file it was opened from.</summary>
        Public Function SaveSheet() As Boolean
            Try
                mBook.Save()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Saves the workbook to another file; the format is the file's extension.</summary>
        Public Function SaveSheetAs(ByVal sPath As String, ByVal iFormat As Integer) As Boolean
            Try
                mBook.SaveAs(sPath)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub CloseSheet()
            If mBook IsNot Nothing Then mBook.Dispose()
            mBook = Nothing
            mSheet = Nothing
        End Sub

        Public Sub CloseWorkSheet()
            mSheet = Nothing
        End Sub

        Public Sub CloseWorkbook()
            CloseSheet()
        End Sub

        Public Sub QuitExcel()
        End Sub
    End Class
End Namespace
