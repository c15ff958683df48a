' Lets the user pick points in the active AutoCAD drawing from an Excel add-in and appends each
' point's coordinates as a worksheet row. GetAcadApp fills the shared AcadApp and ThisDrawing
' fields, which point and pointcs then use. Both picking routines prompt for numbered points in an
' endless loop, and only an error from GetPoint, such as the user cancelling, ends the sub. point
' writes to the DigitizePoint sheet, while pointcs writes headers and an index into the active
' sheet.
Imports Excel = Microsoft.Office.Interop.Excel

Public Class CadNet

    Public Shared AcadApp As Object 'Autocad.Application
    Public Shared ThisDrawing As Object 'Autocad.Document

    Shared Sub GetAcadApp()
        On Error Resume Next
        AcadApp = GetObject(, "AutoCAD.Application")
        ' If GetObject fails, the fields are left as they were, so AcadApp may still be Nothing
        ' when the caller carries on.
        If Err.Number <> 0 Then
            Err.Clear()
            MsgBox("Could not get Autocad's application object. Is it open?")
            If Err.Number <> 0 Then
                MsgBox(Err.Description)
            End If
            Exit Sub
        End If
        ThisDrawing = AcadApp.ActiveDocument
        AcadApp.Visible = True


        ' This message appears on every successful connection, after ThisDrawing has been set.
        MsgBox("Seems that Autocad is open and running,maybe you didn't create a new project!")
    End Sub

    Shared Sub AddLine()
        ThisDrawing.Utility.AddLine(1, "")
    End Sub
    Public Shared Sub point()

        Dim app As Microsoft.Office.Interop.Excel.Application = AddInAccessors.AddInAccessor.ThisAddIn.Application

        Dim WbkAc As Excel.Workbook
        WbkAc = app.ActiveWorkbook
        Dim WksAc As Excel.Worksheet
        WksAc = WbkAc.Sheets("DigitizePoint")

        Dim u As Integer
        Dim i As Integer
        Dim ax

        Dim wks

        For Each wks In app.Sheets

            If wks.Name = "DigitizePoint" Then
                WksAc.Activate()
                'get the instance of the running autocad
                On Error Resume Next
                ' The sub reconnects only while AcadApp is Nothing, so ThisDrawing keeps the
                ' document captured at the first connection.
                If AcadApp Is Nothing Then Call CadNet.GetAcadApp()
                AcadApp.Visible = True
                u = 1
                Do While 0 = 0
                    ' Prompts read "t 1", "t 2" and so on.
                    ax = ThisDrawing.Utility.GetPoint(, "t " & CStr(u) & "")
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Exit Sub
                    End If
                    ' The search runs up from row 65536 of column 4, and the new point goes to the
                    ' row below the last one found.
                    i = WksAc.Range(app.Cells(65536, 4), app.Cells(65536, 4)).End(3).Row
                    ' Columns are x into 4, y into 3 and z into 6.
                    WksAc.Range(app.Cells(i + 1, 4), app.Cells(i + 1, 4)).Value = Format(ax(0), "")
                    WksAc.Range(app.Cells(i + 1, 3), app.Cells(i + 1, 3)).Value = Format(ax(1), "")
                    WksAc.Range(app.Cells(i + 1, 6), app.Cells(i + 1, 6)).Value = Format(ax(2), "")
                    u = u + 1

                Loop
                Exit For
            End If

        Next
    End Sub

    Public Shared Sub pointcs()


        Dim app As Microsoft.Office.Interop.Excel.Application = AddInAccessors.AddInAccessor.ThisAddIn.Application

        Dim WbkAc As Excel.Workbook
        WbkAc = app.ActiveWorkbook
        Dim WksAc As Excel.Worksheet
        WksAc = WbkAc.ActiveSheet
        WksAc.Activate()
        'get the instance of the running autocad
        On Error Resume Next
        ' Unlike point, this always reconnects, so ThisDrawing follows the currently active
        ' document.
        Call CadNet.GetAcadApp()
        AcadApp.Visible = True
        Dim u As Integer
        Dim i As Integer
        Dim ax
        u = 1
        Do While 0 = 0
            ax = ThisDrawing.Utility.GetPoint(, "t " & CStr(u) & "")
            If Err.Number <> 0 Then
                Err.Clear()
                Exit Sub
            End If

            ' The headers are rewritten on each pass and match x in column 3, y in 2 and z in 4.
            WksAc.Range(app.Cells(1, 1), app.Cells(1, 1)).Value = "Index"
            WksAc.Range(app.Cells(1, 3), app.Cells(1, 3)).Value = "x"
            WksAc.Range(app.Cells(1, 2), app.Cells(1, 2)).Value = "y"
            WksAc.Range(app.Cells(1, 4), app.Cells(1, 4)).Value = "z"

            ' On an empty sheet, the search stops at the z header in row 1, so i is 1 and the
            ' first point lands in row 2.
            i = WksAc.Range(app.Cells(65536, 4), app.Cells(65536, 4)).End(3).Row
            ' u starts at 1 on each call, so rows appended by a later run restart their numbering.
            WksAc.Range(app.Cells(i + 1, 1), app.Cells(i + 1, 1)).Value = u.ToString
            WksAc.Range(app.Cells(i + 1, 3), app.Cells(i + 1, 3)).Value = Format(ax(0), "")
            WksAc.Range(app.Cells(i + 1, 2), app.Cells(i + 1, 2)).Value = Format(ax(1), "")
            WksAc.Range(app.Cells(i + 1, 4), app.Cells(i + 1, 4)).Value = Format(ax(2), "")
            u = u + 1
        Loop

    End Sub


End Class
