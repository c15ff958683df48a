Imports Microsoft.Office.Interop
Imports System.Windows.Forms

Public Class CadNetTests

    ''' <summary>
    ''' xUnit builds a new instance of the class per test, so each test gets its own Excel
    ''' application.
    ''' </summary>
    Private ReadOnly App As New Excel.Application

    Public Sub New()
        Dim addIn As New ThisAddIn(App)
    End Sub

    ' Runs a job of CadNet's with the picks typed on standard input, closing each message box
    ' that it shows as a user would.
    Private Shared Sub Run(job As Action, Optional picks As String = "")
        ' Each line of picks is one x,y,z pick; an empty line cancels, as the point test shows.
        Console.SetIn(New IO.StringReader(picks))
        ' A Windows Forms timer ticks through the message loop that a modal box keeps pumping, so
        ' open boxes close every 100 ms and the job is never left waiting on one.
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' ToArray copies the list first, since closing a form
                                        ' removes it from OpenForms.
                                        For Each box In Application.OpenForms.Cast(Of Form).ToArray()
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            job()
        End Using
    End Sub

    Private Shared Function Values(sheet As Excel.Worksheet, ParamArray addresses As String()) As Object()
        ' Reads the cells in the given order, so one Assert.Equal checks a whole row.
        Return addresses.Select(Function(address) sheet.Range(address).Value).ToArray()
    End Function

    <Fact>
    Public Sub PointWritesEachRunsPicksBelowTheLastRowOfDigitizePoint()
        Dim digitizePoint = App.ActiveWorkbook.Sheets.Add()
        digitizePoint.Name = "DigitizePoint"
        digitizePoint.Range("D1").Value = "x"
        Dim other = App.ActiveWorkbook.Sheets.Add()

        Run(AddressOf CadNet.point, "1.5,2.5,3.5" & vbLf & "4,5,6" & vbLf & vbLf & "7,8,9" & vbLf)
        Run(AddressOf CadNet.point, "10,11,12" & vbLf)

        ' A pick x,y,z is written as y in C, x in D and z in F, so 1.5,2.5,3.5 gives 2.5, 1.5,
        ' 3.5, starting just below the header in row 1.
        Assert.Equal(New Object() {2.5, 1.5, 3.5}, Values(digitizePoint, "C2", "D2", "F2"))
        Assert.Equal(New Object() {5.0, 4.0, 6.0}, Values(digitizePoint, "C3", "D3", "F3"))
        ' The cancel ended the first run before 7,8,9; the second run appends below it.
        Assert.Equal(New Object() {11.0, 10.0, 12.0}, Values(digitizePoint, "C4", "D4", "F4"))
        ' Ten cells: the header plus three picks of three values each.
        Assert.Equal(10.0, App.WorksheetFunction.CountA(digitizePoint.Range("A1:IV65536")))
        ' The other sheet is the active one, so point finds DigitizePoint by name rather than
        ' writing to the active sheet.
        Assert.Equal(0.0, App.WorksheetFunction.CountA(other.Range("A1:IV65536")))
    End Sub

    <Fact>
    Public Sub PointNeedsADigitizePointSheet()
        App.ActiveWorkbook.Sheets.Add()
        Assert.ThrowsAny(Of Exception)(Sub() Run(AddressOf CadNet.point, "1,2,3" & vbLf))
    End Sub

    <Fact>
    Public Sub PointcsWritesTheHeaderAndNumberedPicksOnTheActiveSheet()
        Dim sheet = App.ActiveWorkbook.Sheets.Add()

        Run(AddressOf CadNet.pointcs, "1,2,3" & vbLf & "4,5,6" & vbLf)

        ' pointcs lays out index, y, x, z, with the index in front, unlike point.
        Assert.Equal(New Object() {"Index", "y", "x", "z"}, Values(sheet, "A1", "B1", "C1", "D1"))
        Assert.Equal(New Object() {1.0, 2.0, 1.0, 3.0}, Values(sheet, "A2", "B2", "C2", "D2"))
        Assert.Equal(New Object() {2.0, 5.0, 4.0, 6.0}, Values(sheet, "A3", "B3", "C3", "D3"))
        ' Two picks fill only rows 2 and 3.
        Assert.Null(sheet.Range("A4").Value)
    End Sub

    <Fact>
    Public Sub GetAcadAppAttachesToTheRunningAutoCAD()
        ' Clearing both fields shows that GetAcadApp sets them itself.
        CadNet.AcadApp = Nothing
        CadNet.ThisDrawing = Nothing

        Run(AddressOf CadNet.GetAcadApp)

        Dim acad As AutoCAD.AcadApplication = Assert.IsType(Of AutoCAD.AcadApplication)(CadNet.AcadApp)
        Assert.True(acad.Visible)
        Assert.Same(acad.ActiveDocument, CadNet.ThisDrawing)
    End Sub

    <Fact>
    Public Sub AddLineAddsALineToTheDrawing()
        Run(AddressOf CadNet.GetAcadApp)
        Dim drawing As AutoCAD.AcadDocument = CadNet.ThisDrawing
        ' Counting before and after keeps the check valid whatever lines earlier tests drew.
        Dim before = drawing.Lines.Count

        CadNet.AddLine()

        Assert.Equal(before + 1, drawing.Lines.Count)
        Assert.Equal(New Object() {1, ""}, drawing.Lines.Last())
    End Sub

End Class
