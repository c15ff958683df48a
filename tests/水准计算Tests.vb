Imports Microsoft.Office.Interop

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class 水准计算Tests

    <Fact>
    Public Sub 清除编辑区表格ClearsTheInputListAndKeepsBenchmarksAndRecord()
        Dim app As New Excel.Application
        Dim sheet = app.ActiveWorkbook.Sheets.Add()
        Dim addIn As New ThisAddIn(app)
        sheet.Range("L8").Value = "BM1"
        sheet.Range("M9").Value = "98.5"
        sheet.Range("A10").Value = "BM1"
        ' Fills the input block K11:O13; P11, just outside it, and the cells above row 11 must
        ' survive.
        sheet.Range("K11:O13").Value = "1"
        sheet.Range("P11").Value = "1"

        水准计算.清除编辑区表格()

        ' The whole of K11:O down to row 65536 must be empty afterwards.
        Assert.Equal(0.0, app.WorksheetFunction.CountA(sheet.Range("K11:O65536")))
        Assert.Equal("BM1", sheet.Range("L8").Value)
        ' The text written to M9 reads back as the number 98.5.
        Assert.Equal(98.5, sheet.Range("M9").Value)
        Assert.Equal("BM1", sheet.Range("A10").Value)
        Assert.Equal(1.0, sheet.Range("P11").Value)
    End Sub

End Class
