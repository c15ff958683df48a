''' <summary>
''' Does Excel's part for the add-in: opens a CSV file as a workbook with one sheet named after
''' the file, runs the add-in's commands on it in order and prints the sheet back as CSV.
''' Example.exe SHEET.csv COMMAND...  or  Example.exe angle X1 Y1 X2 Y2
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        Try
            If args(0) = "angle" Then
                Console.WriteLine(AngleCalculator.CalculateAngle(CDbl(args(1)), CDbl(args(2)), CDbl(args(3)), CDbl(args(4))))
                Return 0
            End If

            Dim app As New Microsoft.Office.Interop.Excel.Application
            Dim sheet = app.ActiveWorkbook.Sheets.Add()
            sheet.Name = IO.Path.GetFileNameWithoutExtension(args(0))
            Dim lines = IO.File.ReadAllLines(args(0))
            For row = 1 To lines.Length
                Dim fields = lines(row - 1).Split(","c)
                For column = 1 To fields.Length
                    sheet.Cells(row, column).Value = fields(column - 1)
                Next
            Next

            Dim addIn As New ThisAddIn(app)
            For Each job In args.Skip(1)
                Select Case job
                    Case "ShuiZhunJiSuan" : 水准计算.ShuiZhunJiSuan()
                    Case "point" : CadNet.point()
                    Case "pointcs" : CadNet.pointcs()
                    Case "GetAcadApp" : CadNet.GetAcadApp()
                    Case "AddLine" : CadNet.AddLine()
                    Case Else : Throw New ArgumentException("Unknown command: " & job)
                End Select
            Next

            ' The sheet's extent: the lowest filled row of columns A to IV.
            Dim lastRow = 0, lastColumn = 0
            For column = 1 To 256
                Dim bottom = sheet.Cells(65536, column).End(3).Row
                If bottom > 1 OrElse sheet.Cells(1, column).Value IsNot Nothing Then
                    lastRow = Math.Max(lastRow, bottom)
                    lastColumn = column
                End If
            Next
            For Each row In Enumerable.Range(1, lastRow)
                Console.WriteLine(String.Join(",", Enumerable.Range(1, lastColumn).Select(Function(column) sheet.Cells(row, column).Value)))
            Next
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

End Module
