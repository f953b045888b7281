' Stand-in for the ADODB library (ActiveX Data Objects), which can't be had here: an in-memory
' Recordset over a System.Data.DataTable with the members that SELLENIX calls. Filter takes a
' DataTable expression such as "X_Flag<=2" or FilterGroupEnum.adFilterNone; Sort takes fields separated
' by commas, each optionally followed by ASC or DESC, and keeps the order of equal rows. Field values are written
' to the table at once.
Namespace ADODB
    Public Enum FilterGroupEnum
        adFilterNone = 0
    End Enum

    Public Class Recordset
        Private ReadOnly mTable As DataTable
        Private mView As New List(Of DataRow)
        Private mPos As Integer
        Private mFilter As Object = FilterGroupEnum.adFilterNone
        Private mSort As String = ""

        Public Sub New(ByVal table As DataTable)
            mTable = table
            Refresh()
        End Sub

        ''' <summary>The rows behind the recordset, in their stored order.</summary>
        Public ReadOnly Property Table As DataTable
            Get
                Return mTable
            End Get
        End Property

        Public Property Filter As Object
            Get
                Return mFilter
            End Get
            Set(ByVal value As Object)
                mFilter = value
                Refresh()
            End Set
        End Property

        Public Property Sort As String
            Get
                Return mSort
            End Get
            Set(ByVal value As String)
                mSort = If(value, "")
                Refresh()
            End Set
        End Property

        ''' <summary>Rebuilds the view from the filter and the sort and moves to its first row.</summary>
        Private Sub Refresh()
            Dim sFilter As String = If(TypeOf mFilter Is String, CStr(mFilter), "")
            Dim rows As IEnumerable(Of DataRow)
            If sFilter.Trim = "" Then
                rows = mTable.Rows.Cast(Of DataRow)()
            Else
                Dim oSelected As New HashSet(Of DataRow)(mTable.Select(sFilter))
                rows = mTable.Rows.Cast(Of DataRow)().Where(Function(r) oSelected.Contains(r))
            End If
            Dim oSorted As IOrderedEnumerable(Of DataRow) = Nothing
            For Each sPart As String In mSort.Split(","c).Where(Function(s) s.Trim <> "")
                Dim aSort() As String = sPart.Trim.Split(" "c)
                Dim sField As String = aSort(0).Trim("["c, "]"c)
                Dim oKey As Func(Of DataRow, Object) = Function(r) r(sField)
                Dim bDesc As Boolean = aSort.Length > 1 AndAlso aSort(aSort.Length - 1).ToUpperInvariant = "DESC"
                If oSorted Is Nothing Then
                    oSorted = If(bDesc, rows.OrderByDescending(oKey, New ValueComparer), rows.OrderBy(oKey, New ValueComparer))
                Else
                    oSorted = If(bDesc, oSorted.ThenByDescending(oKey, New ValueComparer), oSorted.ThenBy(oKey, New ValueComparer))
                End If
            Next
            If oSorted IsNot Nothing Then rows = oSorted
            mView = rows.ToList
            mPos = 0
        End Sub

        Private Class ValueComparer
            Implements IComparer(Of Object)
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer(Of Object).Compare
                If IsDBNull(x) OrElse x Is Nothing Then Return If(IsDBNull(y) OrElse y Is Nothing, 0, -1)
                If IsDBNull(y) OrElse y Is Nothing Then Return 1
                Return Comparer.Default.Compare(x, y)
            End Function
        End Class

        Public ReadOnly Property RecordCount As Integer
            Get
                Return mView.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return mPos >= mView.Count
            End Get
        End Property

        Public Sub MoveFirst()
            mPos = 0
        End Sub

        Public Sub MoveLast()
            mPos = Math.Max(mView.Count - 1, 0)
        End Sub

        Public Sub MoveNext()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True.")
            mPos += 1
        End Sub

        Public Sub Close()
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Friend ReadOnly Property CurrentRow As DataRow
            Get
                If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True.")
                Return mView(mPos)
            End Get
        End Property
    End Class

    Public Class Fields
        Implements IEnumerable
        Private ReadOnly mRs As Recordset

        Friend Sub New(ByVal rs As Recordset)
            mRs = rs
        End Sub

        ''' <summary>A field by name or by index from 0.</summary>
        Default Public ReadOnly Property Item(ByVal index As Object) As Field
            Get
                Dim oCol As DataColumn
                If TypeOf index Is String Then
                    oCol = mRs.Table.Columns(CStr(index))
                    If oCol Is Nothing Then Throw New IndexOutOfRangeException("Item cannot be found: " & CStr(index))
                Else
                    oCol = mRs.Table.Columns(CInt(index))
                End If
                Return New Field(mRs, oCol)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return mRs.Table.Columns.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mRs.Table.Columns.Cast(Of DataColumn)().Select(Function(c) New Field(mRs, c)).GetEnumerator()
        End Function
    End Class

    Public Class Field
        Private ReadOnly mRs As Recordset
        Private ReadOnly mCol As DataColumn

        Friend Sub New(ByVal rs As Recordset, ByVal col As DataColumn)
            mRs = rs
            mCol = col
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mCol.ColumnName
            End Get
        End Property

        ''' <summary>The ADO data type: 200 text, 5 double, 3 integer, 11 boolean, 7 date.</summary>
        Public ReadOnly Property Type As Integer
            Get
                Select Case System.Type.GetTypeCode(mCol.DataType)
                    Case TypeCode.Double, TypeCode.Single, TypeCode.Decimal : Return 5
                    Case TypeCode.Int32, TypeCode.Int16, TypeCode.Int64 : Return 3
                    Case TypeCode.Boolean : Return 11
                    Case TypeCode.DateTime : Return 7
                    Case Else : Return 200
                End Select
            End Get
        End Property

        Public Property Value As Object
            Get
                Return mRs.CurrentRow(mCol)
            End Get
            Set(ByVal value As Object)
                mRs.CurrentRow(mCol) = If(value, DBNull.Value)
            End Set
        End Property
    End Class
End Namespace
