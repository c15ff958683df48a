' Stand-in for Excel, the host program, which is not here: only the parts of its object model
' that the add-in calls. Cell values are kept for real and treated as Excel treats them;
' formatting is kept, not drawn.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
        xlLineStyleNone = -4142
    End Enum

    Public Enum XlColorIndex
        xlColorIndexAutomatic = -4105
    End Enum

    Public Enum XlBorderWeight
        xlThin = 2
        xlMedium = -4138
    End Enum

    Public Enum XlHAlign
        xlHAlignCenter = -4108
    End Enum

    Public Enum XlVAlign
        xlVAlignCenter = -4108
    End Enum

    Public Class Application
        Public ReadOnly Property ActiveWorkbook As Workbook
        Public ReadOnly Property WorksheetFunction As New WorksheetFunction
        Public Property StatusBar As Object
        Public Property Selection As Object

        Public Sub New()
            ActiveWorkbook = New Workbook(Me)
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return ActiveWorkbook.Sheets
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return ActiveWorkbook.ActiveSheet.Cells
            End Get
        End Property
    End Class

    Public Class Workbook
        Friend ReadOnly Application As Application
        Public ReadOnly Property Sheets As Sheets
        Public Property ActiveSheet As Worksheet

        ''' <summary>
        ''' A new workbook here has no sheets and no active sheet until Sheets.Add runs, whereas an
        ''' Excel workbook always holds at least one sheet.
        ''' </summary>
        Friend Sub New(application As Application)
            Me.Application = application
            Sheets = New Sheets(Me)
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly Workbook As Workbook
        Private ReadOnly List As New List(Of Worksheet)

        Friend Sub New(workbook As Workbook)
            Me.Workbook = workbook
        End Sub

        ''' <summary>
        ''' Sheets can only be found by name here: an integer index such as 1 is compared as the
        ''' name "1" and raises this error, whereas Excel also takes a 1-based position.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                For Each sheet In List
                    If sheet.Name = CStr(Index) Then Return sheet
                Next
                Throw New COMException("Invalid index: no sheet named " & CStr(Index), &H8002000B)
            End Get
        End Property

        ' A new sheet, made the active one.
        Public Function Add() As Worksheet
            Dim sheet As New Worksheet(Workbook) With {.Name = "Sheet" & (List.Count + 1)}
            List.Add(sheet)
            sheet.Activate()
            Return sheet
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Workbook As Workbook
        ' The filled cells, by row and column.
        Friend ReadOnly Values As New Dictionary(Of (Row As Integer, Column As Integer), Object)
        Public Property Name As String

        Friend Sub New(workbook As Workbook)
            Me.Workbook = workbook
        End Sub

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, 65536, 256)
            End Get
        End Property

        ' By address ("A10:I65536", "N11") or by two cells of this sheet.
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                If TypeOf Cell1 Is String Then
                    Dim parts = CStr(Cell1).Split(":"c)
                    Cell1 = Cell(parts(0))
                    Cell2 = Cell(parts(parts.Length - 1))
                End If
                Dim first As Range = Cell1, last As Range = If(Cell2, Cell1)
                If first.Sheet IsNot Me OrElse last.Sheet IsNot Me Then
                    Throw New COMException("Method 'Range' of object '_Worksheet' failed: the cells are on another sheet", &H800A03EC)
                End If
                Return New Range(Me, Math.Min(first.Row, last.Row), Math.Min(first.Column, last.Column),
                                 Math.Max(first.LastRow, last.LastRow), Math.Max(first.LastColumn, last.LastColumn))
            End Get
        End Property

        ''' <summary>
        ''' Only plain addresses parse here: a "$" makes CInt fail, whereas Excel accepts absolute
        ''' addresses such as "$A$1".
        ''' </summary>
        Private Function Cell(address As String) As Range
            Dim letters = address.TakeWhile(AddressOf Char.IsLetter).Count()
            Dim column = 0
            For Each letter In address.Substring(0, letters).ToUpperInvariant()
                column = column * 26 + AscW(letter) - AscW("A"c) + 1
            Next
            Dim row = CInt(address.Substring(letters))
            Return New Range(Me, row, column, row, column)
        End Function

        Public Sub [Select]()
            Activate()
        End Sub

        Public Sub Activate()
            Workbook.ActiveSheet = Me
        End Sub
    End Class

    Public Class Range
        Implements IEnumerable

        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Column As Integer, LastRow As Integer, LastColumn As Integer
        Private ReadOnly BorderByIndex As New Dictionary(Of XlBordersIndex, Border)
        Public ReadOnly Property Row As Integer
        Public Property HorizontalAlignment As Object
        Public Property VerticalAlignment As Object
        Public Property NumberFormatLocal As Object

        Friend Sub New(sheet As Worksheet, row As Integer, column As Integer, lastRow As Integer, lastColumn As Integer)
            Me.Sheet = sheet
            Me.Row = row
            Me.Column = column
            Me.LastRow = lastRow
            Me.LastColumn = lastColumn
        End Sub

        Default Public ReadOnly Property Item(RowIndex As Integer, ColumnIndex As Integer) As Range
            Get
                Return New Range(Sheet, Row + RowIndex - 1, Column + ColumnIndex - 1, Row + RowIndex - 1, Column + ColumnIndex - 1)
            End Get
        End Property

        ' Reads the first cell. Written, a value goes to every cell of the range: a numeric string
        ' is stored as a number, "" empties the cell, and a range gives its value.
        Public Property Value As Object
            Get
                ' Only the top-left cell is read, even for a block, whereas Excel returns a
                ' two-dimensional array for a multi-cell range.
                Dim found As Object = Nothing
                Sheet.Values.TryGetValue((Row, Column), found)
                Return found
            End Get
            Set(value As Object)
                If TypeOf value Is Range Then value = CType(value, Range).Value
                Dim number As Double
                If TypeOf value Is String AndAlso Double.TryParse(CStr(value), number) Then value = number
                For r = Row To LastRow
                    For c = Column To LastColumn
                        If value Is Nothing OrElse "".Equals(value) Then
                            Sheet.Values.Remove((r, c))
                        Else
                            Sheet.Values((r, c)) = value
                        End If
                    Next
                Next
            End Set
        End Property

        ' Up (3), the one direction the add-in asks for: the last filled cell above, or row 1.
        Public ReadOnly Property [End](Direction As Integer) As Range
            Get
                ' Direction is ignored, so every call searches upward. From a filled cell with a
                ' filled cell just above, this gives the next filled cell up, whereas Excel goes
                ' to the top of that filled run.
                Dim found = 1
                For Each filled In Sheet.Values.Keys
                    If filled.Column = Column AndAlso filled.Row < Row AndAlso filled.Row > found Then found = filled.Row
                Next
                Return New Range(Sheet, found, Column, found, Column)
            End Get
        End Property

        Public ReadOnly Property Borders(Index As XlBordersIndex) As Border
            Get
                If Not BorderByIndex.ContainsKey(Index) Then BorderByIndex(Index) = New Border
                Return BorderByIndex(Index)
            End Get
        End Property

        Public Sub [Select]()
            Sheet.Workbook.Application.Selection = Me
        End Sub

        ' Each cell, row by row.
        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            For r = Row To LastRow
                For c = Column To LastColumn
                    Yield New Range(Sheet, r, c, r, c)
                Next
            Next
        End Function
    End Class

    Public Class Border
        Public Property LineStyle As Object
        Public Property ColorIndex As Object
        Public Property Weight As Object
    End Class

    Public Class WorksheetFunction
        ' The number of filled cells in the range.
        Public Function CountA(Arg1 As Object) As Double
            Dim block As Range = Arg1
            Return block.Sheet.Values.Keys.Where(Function(filled) filled.Row >= block.Row AndAlso filled.Row <= block.LastRow AndAlso
                                                                  filled.Column >= block.Column AndAlso filled.Column <= block.LastColumn).Count()
        End Function
    End Class

End Namespace
