' Generates a simulated differential-levelling record on one worksheet, which is both input and
' output. It reads a start benchmark from L8:M8, a list of target points from row 11 in columns K
' to O, and an end benchmark from L9:M9, then writes rows downward from the start row. Each
' target's reading is its elevation subtracted from the current height of instrument; when that
' reading falls outside the minimum/maximum window, random turning points are inserted until it
' fits. The run closes on the end benchmark with a random whole-millimetre misclosure and then
' formats the block. Row positions are found again from the sheet's last filled cells each time,
' not kept in a running counter.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Partial Public Class 水准计算

    ''' <summary>
    ''' Everything runs in this one Sub: validate settings, clear old output, write the start row,
    ''' loop over targets, close on the end benchmark, then format. A failed check ends it without
    ''' touching the sheet, because all later work sits in the final Else branches.
    ''' </summary>
    Public Shared Sub ShuiZhunJiSuan()

        ' ActiveWorkbook must be open and must contain the sheet named by entry 2258, or the
        ' Sheets lookup below fails before any check runs.
        Dim ExcelApp As Excel.Application = AddInAccessors.AddInAccessor.ThisAddIn.Application
        Dim MyBook As Excel.Workbook = ExcelApp.ActiveWorkbook
        ' The same sheet name is looked up again in each With block below, so MySheet1 and those
        ' With targets are one sheet.
        Dim MySheet1 As Excel.Worksheet = MyBook.Sheets(StringLookup.StringTable.GetString(2258))

        ' Columns are 1-based numbers. 高程列 and 已知高程列 are both 7, so the known start and end
        ' elevations share one column with computed point and turning-point elevations. They are
        ' held as Object, so the Val calls and comparisons below work on boxed Doubles.
        Dim 点号列 As Object = 1
        Dim 备注列 As Object = 2
        Dim 视线高列 As Object = 3
        Dim 后视列 As Object = 4
        Dim 中视列 As Object = 5
        Dim 前视列 As Object = 6
        Dim 高程列 As Object = 7
        Dim 设计高程列 As Object = 8
        Dim 偏差列 As Object = 9
        Dim 已知高程列 As Object = 7
        ' Output starts at row 10, while the input list starts at row 11 in columns K to O. That
        ' is why output columns must stay out of 11 to 15.
        Dim 起始行 As Object = 10
        ' Last column letter of the output block. It is combined with row numbers to build the
        ' block's range address for clearing, border removal and final formatting.
        Dim 末列 As Object = StringLookup.StringTable.GetString(2268)

        ' KKK is the offset into the input list, so each target is read from row 10 + KKK. XMax is
        ' the count of targets.
        Dim XMax As Integer, KKK As Integer
        Dim r As Integer, c1 As Integer
        ' The turning-point counter starts once and only increments, through every target and the
        ' closing leg, so turning-point names do not repeat within one run.
        Dim 转点序号 As Integer
        ' Misclosure in whole millimetres. It is divided by 1000 wherever it is added to an
        ' elevation in metres.
        Dim 闭合差 As Double
        Dim 点名 As Object, 备注 As Object
        Dim 单元格 As Excel.Range

        点号列 = Val(点号列)
        备注列 = Val(备注列)
        视线高列 = Val(视线高列)
        后视列 = Val(后视列)
        中视列 = Val(中视列)
        前视列 = Val(前视列)
        高程列 = Val(高程列)
        设计高程列 = Val(设计高程列)
        偏差列 = Val(偏差列)
        已知高程列 = Val(已知高程列)
        起始行 = Val(起始行)
        ' Each zero check shows a message and falls through to End Sub. The OK/Cancel result is
        ' not read, so either button just ends the run.
        If 点号列 = 0 Then
            MsgBox(StringLookup.StringTable.GetString(2274), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf 备注列 = 0 Then
            MsgBox(StringLookup.StringTable.GetString(2310), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf 视线高列 = 0 Then
            MsgBox(StringLookup.StringTable.GetString(2334), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf 后视列 = 0 Then
            MsgBox(StringLookup.StringTable.GetString(2362), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf 中视列 = 0 Then
            MsgBox(StringLookup.StringTable.GetString(2388), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf 前视列 = 0 Then
            MsgBox(StringLookup.StringTable.GetString(2414), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf 高程列 = 0 Then
            MsgBox(StringLookup.StringTable.GetString(2440), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf 设计高程列 = 0 Then
            MsgBox(StringLookup.StringTable.GetString(2470), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf 偏差列 = 0 Then
            MsgBox(StringLookup.StringTable.GetString(2500), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf 已知高程列 = 0 Then
            MsgBox(StringLookup.StringTable.GetString(2526), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf 起始行 = 0 Then
            MsgBox(StringLookup.StringTable.GetString(2556), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf 末列 = "" Then
            MsgBox(StringLookup.StringTable.GetString(2582), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        ElseIf (点号列 > 10 And 点号列 < 16) Or (备注列 > 10 And 备注列 < 16) Or (视线高列 > 10 And 视线高列 < 16) Or (后视列 > 10 And 后视列 < 16) Or (中视列 > 10 And 中视列 < 16) Or (前视列 > 10 And 前视列 < 16) Or (高程列 > 10 And 高程列 < 16) Or (设计高程列 > 10 And 设计高程列 < 16) Or (偏差列 > 10 And 偏差列 < 16) Or (已知高程列 > 10 And 已知高程列 < 16) Then
            MsgBox(StringLookup.StringTable.GetString(2608), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
        Else

            ' Reading window in metres. A reading (HI minus target elevation) below the minimum,
            ' or at or above the maximum, triggers turning points.
            Dim 最大读数 As Object = 3.5
            Dim 最小读数 As Object = 0.5
            ' Misclosure range in millimetres, used to draw the random closing error after the
            ' target loop.
            Dim 闭合差上限 As Object = 5
            Dim 闭合差下限 As Object = -5
            Dim 高差上限 As Object = 0.01
            Dim 高差下限 As Object = -0.01
            ' Turning-point names are this prefix followed by 转点序号, for example the prefix then 1,
            ' 2, 3 in order of insertion.
            Dim 转点前缀 As Object = StringLookup.StringTable.GetString(2658)
            ' 0 writes deviations in millimetres (value ×1000) and uses format 3174. 1 keeps
            ' metres and format 3008.
            Dim 偏差单位 As Object = 0
            ' Prefix placed before numeric station values when building point names. Non-numeric
            ' names are copied without it.
            Dim 桩号前缀 As Object = ""
            ' 1 writes an elevation on each turning-point row. Any other value leaves that cell
            ' empty, and the row is still found through its name and HI.
            Dim 计算转点高程 As Object = 1
            最大读数 = Val(最大读数)
            最小读数 = Val(最小读数)
            闭合差上限 = Val(闭合差上限)
            闭合差下限 = Val(闭合差下限)
            高差上限 = Val(高差上限)
            高差下限 = Val(高差下限)
            偏差单位 = Val(偏差单位)
            计算转点高程 = Val(计算转点高程)
            ' 1 leaves readings in metres. Any other value rescales the backsight, intermediate
            ' and foresight columns by 1000 at the end.
            Dim 读数单位 As Object = 1

            If 最大读数 = 0 Then
                MsgBox(StringLookup.StringTable.GetString(2666), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
            ElseIf 最小读数 = 0 Then
                MsgBox(StringLookup.StringTable.GetString(2700), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2298))
            ElseIf 最大读数 - 最小读数 < 0.5 Then
                MsgBox(StringLookup.StringTable.GetString(2734), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, StringLookup.StringTable.GetString(2822))
            Else

                '########首先避免出现重复计算，导致数据紊乱

                MySheet1.Select()
                ' MySheet1 was selected just above, so every ExcelApp.Cells reference below
                ' resolves on it. If another sheet were active, Range(Cells, Cells) on MySheet1
                ' would mix sheets and fail. The output block is cleared from the start row to row
                ' 65536.
                MySheet1.Range(StringLookup.StringTable.GetString(2834) & 起始行 & StringLookup.StringTable.GetString(2840) & 末列 & 65536).Value = ""
                ' Design-elevation and deviation columns are cleared on their own as well, so they
                ' are empty even if they lie outside the block address built above.
                MySheet1.Range(ExcelApp.Cells(起始行, 设计高程列), ExcelApp.Cells(65536, 设计高程列)).Value = ""
                MySheet1.Range(ExcelApp.Cells(起始行, 偏差列), ExcelApp.Cells(65536, 偏差列)).Value = ""
                ExcelApp.StatusBar = StringLookup.StringTable.GetString(2846)
                ' Borders are removed only down to row 300, so borders below row 300 left by a
                ' longer earlier run stay in place.
                MySheet1.Range(StringLookup.StringTable.GetString(2834) & 起始行 & StringLookup.StringTable.GetString(2840) & 末列 & 300).Select()

                With MySheet1.Range(StringLookup.StringTable.GetString(2834) & 起始行 & StringLookup.StringTable.GetString(2840) & 末列 & 300)
                    .Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    .Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    .Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    .Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    .Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    .Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    .Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    .Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                End With

                ' Inside this With, cells are still addressed through MySheet1. The With object
                ' itself is used only by .Cells(9, 12) in the closing row.
                With ExcelApp.Sheets(StringLookup.StringTable.GetString(2258))
                    ' The start row takes its name from L8 and its known elevation from M8.
                    MySheet1.Range(ExcelApp.Cells(起始行, 点号列), ExcelApp.Cells(起始行, 点号列)).Value = MySheet1.Range(ExcelApp.Cells(8, 12), ExcelApp.Cells(8, 12)).Value
                    MySheet1.Range(ExcelApp.Cells(起始行, 已知高程列), ExcelApp.Cells(起始行, 已知高程列)).Value = MySheet1.Range(ExcelApp.Cells(8, 13), ExcelApp.Cells(8, 13)).Value
                    ' Rnd is in [0, 1), so the backsight is max - (max - min)·Rnd, in (0.5, 3.5]
                    ' with the defaults. For example, Rnd 0.4 gives 3.5 - 1.2 = 2.3. Format 298
                    ' sets the digits stored.
                    MySheet1.Range(ExcelApp.Cells(起始行, 后视列), ExcelApp.Cells(起始行, 后视列)).Value = Format(Rnd() * (最小读数 - 最大读数) + 最大读数, StringLookup.StringTable.GetString(298))
                    ' HI = start elevation + backsight, read back from the cells just written, so
                    ' the formatted backsight is what enters HI. For example, 100.000 + 2.300 =
                    ' 102.300.
                    MySheet1.Range(ExcelApp.Cells(起始行, 视线高列), ExcelApp.Cells(起始行, 视线高列)).Value = MySheet1.Range(ExcelApp.Cells(起始行, 已知高程列), ExcelApp.Cells(起始行, 已知高程列)).Value + MySheet1.Range(ExcelApp.Cells(起始行, 后视列), ExcelApp.Cells(起始行, 后视列)).Value

                    ' The loop reads rows 11 to 10 + XMax. This count of non-blank cells therefore
                    ' has to equal the number of consecutive input rows from row 11, or trailing
                    ' targets are skipped.
                    XMax = ExcelApp.WorksheetFunction.CountA(MySheet1.Range(StringLookup.StringTable.GetString(2888)))

                    转点序号 = 1
                    ' For each target, N holds its elevation, K its name or station, L an offset
                    ' for the remark, and O a deviation. The reading HI(c1) - N selects one of
                    ' three branches: below min climbs with turning points, min up to max writes
                    ' the point directly, and max or more descends with turning points.
                    For KKK = 1 To XMax

                        备注 = ""
                        ' r is the last row that has a point name or an elevation, so a point
                        ' with an empty name is not written over, and c1 is the last row that
                        ' has a height of instrument, which is the current setup. Ordinary
                        ' points get no height, so c1 can sit above r. New rows always go at r
                        ' + 1.
                        r = Math.Max(MySheet1.Range(ExcelApp.Cells(65536, 点号列), ExcelApp.Cells(65536, 点号列)).End(3).Row, MySheet1.Range(ExcelApp.Cells(65536, 高程列), ExcelApp.Cells(65536, 高程列)).End(3).Row)
                        c1 = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                        ' Example: HI 102.300 and target 102.000 give 0.300 < 0.5, so this branch
                        ' climbs.
                        If MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value < 最小读数 Then

                            ' The loop test uses <= while the entry test uses <, so the loop
                            ' always runs at least once here. A new reading exactly equal to min
                            ' also gets another turning point.
                            Do While MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value <= 最小读数
                                MySheet1.Range(ExcelApp.Cells(r + 1, 点号列), ExcelApp.Cells(r + 1, 点号列)).Value = 转点前缀 & 转点序号
                                ' Backsight is max - 0.5·Rnd, in (3.0, 3.5]. The foresight on the
                                ' next line is min + 0.5 - 0.5·Rnd, in (0.5, 1.0]. Each turning
                                ' point therefore raises HI by between 2.0 and 3.0 with the
                                ' defaults.
                                MySheet1.Range(ExcelApp.Cells(r + 1, 后视列), ExcelApp.Cells(r + 1, 后视列)).Value = Format((最大读数 - 0.5 - 最大读数) * Rnd() + 最大读数, StringLookup.StringTable.GetString(298))
                                MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value = Format((最小读数 - (最小读数 + 0.5)) * Rnd() + (最小读数 + 0.5), StringLookup.StringTable.GetString(298))
                                ' New HI = previous HI - foresight + backsight. For example,
                                ' 102.300 - 0.800 + 3.200 = 104.700, which leaves a reading of
                                ' 2.700 to the 102.000 target and ends the loop.
                                MySheet1.Range(ExcelApp.Cells(r + 1, 视线高列), ExcelApp.Cells(r + 1, 视线高列)).Value = MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value + MySheet1.Range(ExcelApp.Cells(r + 1, 后视列), ExcelApp.Cells(r + 1, 后视列)).Value
                                If 计算转点高程 = 1 Then
                                    ' Turning-point elevation is previous HI - foresight, for
                                    ' example 102.300 - 0.800 = 101.500.
                                    MySheet1.Range(ExcelApp.Cells(r + 1, 高程列), ExcelApp.Cells(r + 1, 高程列)).Value = MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value
                                End If
                                ' The new turning-point row is now the last row with an HI, so r
                                ' and c1 both move to it, and the next turning point or target
                                ' chains from this setup.
                                r = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                                c1 = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                                转点序号 = 转点序号 + 1
                            Loop

                            With ExcelApp.Sheets(StringLookup.StringTable.GetString(2258))
                                ' A non-empty numeric K value is treated as a station and
                                ' formatted. Empty or non-numeric values are copied as the name,
                                ' and the remark keeps the "" set at the top of the iteration.
                                If CStr(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) <> "" Then
                                    If IsNumeric(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) Then
                                        ' The |value| > 1 guard keeps Int(value) non-zero for the
                                        ' division below. For example, 0.5 would give Int = 0.
                                        If Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) > 1 Then
                                            ' The quotient is 1 only for whole values. For
                                            ' example, 1200 / 1200 = 1 takes format 2908, while
                                            ' 1200.5 / 1200 takes format 2924.
                                            If MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value / Int(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) = 1 Then
                                                点名 = 桩号前缀 & Format(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value, StringLookup.StringTable.GetString(2908))
                                            Else
                                                点名 = 桩号前缀 & Format(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value, StringLookup.StringTable.GetString(2924))
                                            End If
                                            ' The sign of L selects the remark: negative uses
                                            ' prefix 2948 and positive uses 2974, each followed by
                                            ' |L| in format 2954 and suffix 2968. Zero gives text
                                            ' 2980 alone.
                                            If MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value < 0 Then
                                                备注 = StringLookup.StringTable.GetString(2948) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            ElseIf MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value > 0 Then
                                                备注 = StringLookup.StringTable.GetString(2974) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            Else
                                                备注 = StringLookup.StringTable.GetString(2980)
                                            End If
                                        Else
                                            点名 = 桩号前缀 & Format(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value, StringLookup.StringTable.GetString(2924))
                                            ' Stations with |value| ≤ 1 always use format 2924,
                                            ' with the same remark rules as above.
                                            If MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value < 0 Then
                                                备注 = StringLookup.StringTable.GetString(2948) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            ElseIf MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value > 0 Then
                                                备注 = StringLookup.StringTable.GetString(2974) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            Else
                                                备注 = StringLookup.StringTable.GetString(2980)
                                            End If
                                        End If
                                    Else
                                        点名 = MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value
                                    End If
                                Else
                                    点名 = MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value
                                End If
                            End With
                            ' When name and remark share a column, both go into one cell joined by
                            ' separator 2988. Otherwise each goes to its own column.
                            If 点号列 = 备注列 Then
                                MySheet1.Range(ExcelApp.Cells(r + 1, 点号列), ExcelApp.Cells(r + 1, 点号列)).Value = 点名 & StringLookup.StringTable.GetString(2988) & 备注
                            Else
                                MySheet1.Range(ExcelApp.Cells(r + 1, 点号列), ExcelApp.Cells(r + 1, 点号列)).Value = 点名
                                MySheet1.Range(ExcelApp.Cells(r + 1, 备注列), ExcelApp.Cells(r + 1, 备注列)).Value = 备注
                            End If
                            ' Only targets with a value in O get a design elevation and deviation.
                            ' Design = N - O; for example, 102.012 - 0.012 = 102.000, with
                            ' deviation 0.012 in metres or 12 in millimetres.
                            If CStr(MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value) <> "" Then
                                MySheet1.Range(ExcelApp.Cells(r + 1, 设计高程列), ExcelApp.Cells(r + 1, 设计高程列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value - MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value
                                If 偏差单位 = 1 Then
                                    MySheet1.Range(ExcelApp.Cells(r + 1, 偏差列), ExcelApp.Cells(r + 1, 偏差列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value
                                Else
                                    MySheet1.Range(ExcelApp.Cells(r + 1, 偏差列), ExcelApp.Cells(r + 1, 偏差列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value * 1000
                                End If
                            End If
                            ' The target row's elevation is copied from N unchanged. Only
                            ' turning-point elevations are computed.
                            MySheet1.Range(ExcelApp.Cells(r + 1, 高程列), ExcelApp.Cells(r + 1, 高程列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value
                            ' Row r is the last turning point written, because the loop always
                            ' ran, so it holds the current HI. For example, 104.700 - 102.000
                            ' gives an intermediate reading of 2.700.
                            MySheet1.Range(ExcelApp.Cells(r + 1, 中视列), ExcelApp.Cells(r + 1, 中视列)).Value = Format(MySheet1.Range(ExcelApp.Cells(r, 视线高列), ExcelApp.Cells(r, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value, StringLookup.StringTable.GetString(298))

                        ElseIf MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value < 最大读数 Then

                            ' Nothing has been written since r and c1 were found above, so this
                            ' recomputation gives the same rows.
                            r = Math.Max(MySheet1.Range(ExcelApp.Cells(65536, 点号列), ExcelApp.Cells(65536, 点号列)).End(3).Row, MySheet1.Range(ExcelApp.Cells(65536, 高程列), ExcelApp.Cells(65536, 高程列)).End(3).Row)
                            c1 = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                            With ExcelApp.Sheets(StringLookup.StringTable.GetString(2258))
                                If CStr(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) <> "" Then
                                    If IsNumeric(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) Then
                                        If Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) > 1 Then
                                            If MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value / Int(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) = 1 Then
                                                点名 = 桩号前缀 & Format(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value, StringLookup.StringTable.GetString(2908))
                                            Else
                                                点名 = 桩号前缀 & Format(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value, StringLookup.StringTable.GetString(2924))
                                            End If
                                            If MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value < 0 Then
                                                备注 = StringLookup.StringTable.GetString(2948) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            ElseIf MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value > 0 Then
                                                备注 = StringLookup.StringTable.GetString(2974) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            Else
                                                备注 = StringLookup.StringTable.GetString(2980)
                                            End If
                                        Else
                                            点名 = 桩号前缀 & Format(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value, StringLookup.StringTable.GetString(2924))
                                            If MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value < 0 Then
                                                备注 = StringLookup.StringTable.GetString(2948) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            ElseIf MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value > 0 Then
                                                备注 = StringLookup.StringTable.GetString(2974) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            Else
                                                备注 = StringLookup.StringTable.GetString(2980)
                                            End If
                                        End If
                                    Else
                                        点名 = MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value
                                    End If
                                Else
                                    点名 = MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value
                                End If
                            End With
                            If 点号列 = 备注列 Then
                                MySheet1.Range(ExcelApp.Cells(r + 1, 点号列), ExcelApp.Cells(r + 1, 点号列)).Value = 点名 & StringLookup.StringTable.GetString(2988) & 备注
                            Else
                                MySheet1.Range(ExcelApp.Cells(r + 1, 点号列), ExcelApp.Cells(r + 1, 点号列)).Value = 点名
                                MySheet1.Range(ExcelApp.Cells(r + 1, 备注列), ExcelApp.Cells(r + 1, 备注列)).Value = 备注
                            End If
                            If CStr(MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value) <> "" Then
                                MySheet1.Range(ExcelApp.Cells(r + 1, 设计高程列), ExcelApp.Cells(r + 1, 设计高程列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value - MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value
                                If 偏差单位 = 1 Then
                                    MySheet1.Range(ExcelApp.Cells(r + 1, 偏差列), ExcelApp.Cells(r + 1, 偏差列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value
                                Else
                                    MySheet1.Range(ExcelApp.Cells(r + 1, 偏差列), ExcelApp.Cells(r + 1, 偏差列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value * 1000
                                End If
                            End If
                            MySheet1.Range(ExcelApp.Cells(r + 1, 高程列), ExcelApp.Cells(r + 1, 高程列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value
                            ' c1 is used here because row r may be an earlier point row with no HI
                            ' of its own.
                            MySheet1.Range(ExcelApp.Cells(r + 1, 中视列), ExcelApp.Cells(r + 1, 中视列)).Value = Format(MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value, StringLookup.StringTable.GetString(298))

                        Else

                            ' Descends when the reading is max or more. Backsight comes from the
                            ' low band and foresight from the high band, so HI drops by 2.0 to 3.0
                            ' per turning point. For example, HI 105.000 and target 101.000 give
                            ' 4.0; then BS 0.700 and FS 3.300 give HI 102.400 and a reading of
                            ' 1.4.
                            Do While MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value >= 最大读数
                                MySheet1.Range(ExcelApp.Cells(r + 1, 点号列), ExcelApp.Cells(r + 1, 点号列)).Value = 转点前缀 & 转点序号
                                MySheet1.Range(ExcelApp.Cells(r + 1, 后视列), ExcelApp.Cells(r + 1, 后视列)).Value = Format((最小读数 - (最小读数 + 0.5)) * Rnd() + (最小读数 + 0.5), StringLookup.StringTable.GetString(298))
                                MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value = Format((最大读数 - 0.5 - 最大读数) * Rnd() + 最大读数, StringLookup.StringTable.GetString(298))
                                MySheet1.Range(ExcelApp.Cells(r + 1, 视线高列), ExcelApp.Cells(r + 1, 视线高列)).Value = MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value + MySheet1.Range(ExcelApp.Cells(r + 1, 后视列), ExcelApp.Cells(r + 1, 后视列)).Value
                                If 计算转点高程 = 1 Then
                                    MySheet1.Range(ExcelApp.Cells(r + 1, 高程列), ExcelApp.Cells(r + 1, 高程列)).Value = MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value
                                End If
                                r = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                                c1 = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                                转点序号 = 转点序号 + 1
                            Loop

                            With ExcelApp.Sheets(StringLookup.StringTable.GetString(2258))
                                If CStr(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) <> "" Then
                                    If IsNumeric(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) Then
                                        If Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) > 1 Then
                                            If MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value / Int(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value) = 1 Then
                                                点名 = 桩号前缀 & Format(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value, StringLookup.StringTable.GetString(2908))
                                            Else
                                                点名 = 桩号前缀 & Format(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value, StringLookup.StringTable.GetString(2924))
                                            End If
                                            If MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value < 0 Then
                                                备注 = StringLookup.StringTable.GetString(2948) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            ElseIf MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value > 0 Then
                                                备注 = StringLookup.StringTable.GetString(2974) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            Else
                                                备注 = StringLookup.StringTable.GetString(2980)
                                            End If
                                        Else
                                            点名 = 桩号前缀 & Format(MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value, StringLookup.StringTable.GetString(2924))
                                            If MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value < 0 Then
                                                备注 = StringLookup.StringTable.GetString(2948) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            ElseIf MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value > 0 Then
                                                备注 = StringLookup.StringTable.GetString(2974) & Format(Math.Abs(MySheet1.Range(ExcelApp.Cells(10 + KKK, 12), ExcelApp.Cells(10 + KKK, 12)).Value), StringLookup.StringTable.GetString(2954)) & StringLookup.StringTable.GetString(2968)
                                            Else
                                                备注 = StringLookup.StringTable.GetString(2980)
                                            End If
                                        End If
                                    Else
                                        点名 = MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value
                                    End If
                                Else
                                    点名 = MySheet1.Range(ExcelApp.Cells(10 + KKK, 11), ExcelApp.Cells(10 + KKK, 11)).Value
                                End If
                            End With
                            If 点号列 = 备注列 Then
                                MySheet1.Range(ExcelApp.Cells(r + 1, 点号列), ExcelApp.Cells(r + 1, 点号列)).Value = 点名 & StringLookup.StringTable.GetString(2988) & 备注
                            Else
                                MySheet1.Range(ExcelApp.Cells(r + 1, 点号列), ExcelApp.Cells(r + 1, 点号列)).Value = 点名
                                MySheet1.Range(ExcelApp.Cells(r + 1, 备注列), ExcelApp.Cells(r + 1, 备注列)).Value = 备注
                            End If
                            If CStr(MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value) <> "" Then
                                MySheet1.Range(ExcelApp.Cells(r + 1, 设计高程列), ExcelApp.Cells(r + 1, 设计高程列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value - MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value
                                If 偏差单位 = 1 Then
                                    MySheet1.Range(ExcelApp.Cells(r + 1, 偏差列), ExcelApp.Cells(r + 1, 偏差列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value
                                Else
                                    MySheet1.Range(ExcelApp.Cells(r + 1, 偏差列), ExcelApp.Cells(r + 1, 偏差列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 15), ExcelApp.Cells(10 + KKK, 15)).Value * 1000
                                End If
                            End If
                            MySheet1.Range(ExcelApp.Cells(r + 1, 高程列), ExcelApp.Cells(r + 1, 高程列)).Value = MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value
                            ' As in the climbing branch, row r is the last turning point, since
                            ' the loop ran at least once.
                            MySheet1.Range(ExcelApp.Cells(r + 1, 中视列), ExcelApp.Cells(r + 1, 中视列)).Value = Format(MySheet1.Range(ExcelApp.Cells(r, 视线高列), ExcelApp.Cells(r, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(10 + KKK, 14), ExcelApp.Cells(10 + KKK, 14)).Value, StringLookup.StringTable.GetString(298))

                        End If

                    Next KKK

                    闭合差 = Int((闭合差下限 - 闭合差上限) * Rnd() + 闭合差上限)
                    ' The line above draws the misclosure as Int(5 - 10·Rnd), a whole number of
                    ' millimetres from -5 to 5; for example, Rnd 0.37 gives Int(1.3) = 1. The
                    ' closing leg to the end benchmark in M9 then uses the same three-way test as
                    ' the targets.
                    r = Math.Max(MySheet1.Range(ExcelApp.Cells(65536, 点号列), ExcelApp.Cells(65536, 点号列)).End(3).Row, MySheet1.Range(ExcelApp.Cells(65536, 高程列), ExcelApp.Cells(65536, 高程列)).End(3).Row)
                    c1 = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                    ' The target here is the end benchmark's known elevation in M9.
                    If MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(9, 13), ExcelApp.Cells(9, 13)).Value < 最小读数 Then

                        Do While MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(9, 13), ExcelApp.Cells(9, 13)).Value <= 最小读数
                            MySheet1.Range(ExcelApp.Cells(r + 1, 点号列), ExcelApp.Cells(r + 1, 点号列)).Value = 转点前缀 & 转点序号
                            MySheet1.Range(ExcelApp.Cells(r + 1, 后视列), ExcelApp.Cells(r + 1, 后视列)).Value = Format((最大读数 - 0.5 - 最大读数) * Rnd() + 最大读数, StringLookup.StringTable.GetString(298))
                            MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value = Format((最小读数 - (最小读数 + 0.5)) * Rnd() + (最小读数 + 0.5), StringLookup.StringTable.GetString(298))
                            MySheet1.Range(ExcelApp.Cells(r + 1, 视线高列), ExcelApp.Cells(r + 1, 视线高列)).Value = MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value + MySheet1.Range(ExcelApp.Cells(r + 1, 后视列), ExcelApp.Cells(r + 1, 后视列)).Value
                            If 计算转点高程 = 1 Then
                                MySheet1.Range(ExcelApp.Cells(r + 1, 高程列), ExcelApp.Cells(r + 1, 高程列)).Value = MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value
                            End If
                            r = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                            c1 = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                            转点序号 = 转点序号 + 1
                        Loop
                        ' The closing elevation is M9 + misclosure / 1000, for example 100.500 +
                        ' 0.001 = 100.501. The foresight is then worked back from it, so the
                        ' record misses the known value by exactly the drawn misclosure.
                        MySheet1.Range(ExcelApp.Cells(r + 1, 已知高程列), ExcelApp.Cells(r + 1, 已知高程列)).Value = MySheet1.Range(ExcelApp.Cells(9, 13), ExcelApp.Cells(9, 13)).Value + 闭合差 / 1000
                        MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value = Format(MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(r + 1, 已知高程列), ExcelApp.Cells(r + 1, 已知高程列)).Value, StringLookup.StringTable.GetString(298))

                    ElseIf MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(9, 13), ExcelApp.Cells(9, 13)).Value < 最大读数 Then

                        r = Math.Max(MySheet1.Range(ExcelApp.Cells(65536, 点号列), ExcelApp.Cells(65536, 点号列)).End(3).Row, MySheet1.Range(ExcelApp.Cells(65536, 高程列), ExcelApp.Cells(65536, 高程列)).End(3).Row)
                        c1 = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                        ' This is the direct case. The closing row follows the last written row
                        ' and reads from the current setup at c1.
                        MySheet1.Range(ExcelApp.Cells(r + 1, 已知高程列), ExcelApp.Cells(r + 1, 已知高程列)).Value = MySheet1.Range(ExcelApp.Cells(9, 13), ExcelApp.Cells(9, 13)).Value + 闭合差 / 1000
                        MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value = Format(MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(r + 1, 已知高程列), ExcelApp.Cells(r + 1, 已知高程列)).Value, StringLookup.StringTable.GetString(298))

                    Else

                        Do While MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(9, 13), ExcelApp.Cells(9, 13)).Value >= 最大读数
                            MySheet1.Range(ExcelApp.Cells(r + 1, 点号列), ExcelApp.Cells(r + 1, 点号列)).Value = 转点前缀 & 转点序号
                            MySheet1.Range(ExcelApp.Cells(r + 1, 后视列), ExcelApp.Cells(r + 1, 后视列)).Value = Format((最小读数 - (最小读数 + 0.5)) * Rnd() + (最小读数 + 0.5), StringLookup.StringTable.GetString(298))
                            MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value = Format((最大读数 - 0.5 - 最大读数) * Rnd() + 最大读数, StringLookup.StringTable.GetString(298))
                            MySheet1.Range(ExcelApp.Cells(r + 1, 视线高列), ExcelApp.Cells(r + 1, 视线高列)).Value = MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value + MySheet1.Range(ExcelApp.Cells(r + 1, 后视列), ExcelApp.Cells(r + 1, 后视列)).Value
                            If 计算转点高程 = 1 Then
                                MySheet1.Range(ExcelApp.Cells(r + 1, 高程列), ExcelApp.Cells(r + 1, 高程列)).Value = MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value
                            End If
                            r = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                            c1 = MySheet1.Range(ExcelApp.Cells(65536, 视线高列), ExcelApp.Cells(65536, 视线高列)).End(3).Row
                            转点序号 = 转点序号 + 1
                        Loop
                        ' Same closing rule after descending turning points. c1 is now the last
                        ' turning point, so the foresight is taken from its HI.
                        MySheet1.Range(ExcelApp.Cells(r + 1, 已知高程列), ExcelApp.Cells(r + 1, 已知高程列)).Value = MySheet1.Range(ExcelApp.Cells(9, 13), ExcelApp.Cells(9, 13)).Value + 闭合差 / 1000
                        MySheet1.Range(ExcelApp.Cells(r + 1, 前视列), ExcelApp.Cells(r + 1, 前视列)).Value = Format(MySheet1.Range(ExcelApp.Cells(c1, 视线高列), ExcelApp.Cells(c1, 视线高列)).Value - MySheet1.Range(ExcelApp.Cells(r + 1, 已知高程列), ExcelApp.Cells(r + 1, 已知高程列)).Value, StringLookup.StringTable.GetString(298))

                    End If

                    ' The closing row gets its name from L9 through the With sheet's Cells.
                    MySheet1.Range(ExcelApp.Cells(r + 1, 点号列), ExcelApp.Cells(r + 1, 点号列)).Value = .Cells(9, 12)
                    ' The misclosure is shown as the closing row's deviation, in metres when the
                    ' unit is 1, otherwise in millimetres as drawn.
                    If 偏差单位 = 1 Then
                        MySheet1.Range(ExcelApp.Cells(r + 1, 偏差列), ExcelApp.Cells(r + 1, 偏差列)).Value = 闭合差 / 1000
                    Else
                        MySheet1.Range(ExcelApp.Cells(r + 1, 偏差列), ExcelApp.Cells(r + 1, 偏差列)).Value = 闭合差
                    End If
                End With

                ' The formatted block runs from the start row to the closing row r + 1, so it
                ' covers every row written. The range address is built the same way as for
                ' clearing.
                MySheet1.Range(StringLookup.StringTable.GetString(2834) & 起始行 & StringLookup.StringTable.GetString(2840) & 末列 & (r + 1)).Select()
                With MySheet1.Range(StringLookup.StringTable.GetString(2834) & 起始行 & StringLookup.StringTable.GetString(2840) & 末列 & (r + 1))
                    .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    .VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
                    .NumberFormatLocal = StringLookup.StringTable.GetString(3008)
                    .Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    .Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    ' The outer left, right and bottom edges are medium weight. The top edge and
                    ' all inner lines are thin.
                    With .Borders(Excel.XlBordersIndex.xlEdgeLeft)
                        .LineStyle = Excel.XlLineStyle.xlContinuous
                        .ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
                        .Weight = Excel.XlBorderWeight.xlMedium
                    End With
                    With .Borders(Excel.XlBordersIndex.xlEdgeTop)
                        .LineStyle = Excel.XlLineStyle.xlContinuous
                        .ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
                        .Weight = Excel.XlBorderWeight.xlThin
                    End With
                    With .Borders(Excel.XlBordersIndex.xlEdgeBottom)
                        .LineStyle = Excel.XlLineStyle.xlContinuous
                        .ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
                        .Weight = Excel.XlBorderWeight.xlMedium
                    End With
                    With .Borders(Excel.XlBordersIndex.xlEdgeRight)
                        .LineStyle = Excel.XlLineStyle.xlContinuous
                        .ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
                        .Weight = Excel.XlBorderWeight.xlMedium
                    End With
                    With .Borders(Excel.XlBordersIndex.xlInsideVertical)
                        .LineStyle = Excel.XlLineStyle.xlContinuous
                        .ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
                        .Weight = Excel.XlBorderWeight.xlThin
                    End With
                    With .Borders(Excel.XlBordersIndex.xlInsideHorizontal)
                        .LineStyle = Excel.XlLineStyle.xlContinuous
                        .ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
                        .Weight = Excel.XlBorderWeight.xlThin
                    End With
                End With

                ' Ends with the selection on N11, the first input elevation cell.
                ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(11, 14).Select()

                ' This must run after the block format above, which has just set every column,
                ' including deviation, to format 3008. The deviation column is reset here, to 3174
                ' when deviations are in millimetres.
                If 偏差单位 = 1 Then
                    ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Range(ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(起始行, 偏差列), ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(r + 1, 偏差列)).Select()
                    ExcelApp.Selection.NumberFormatLocal = StringLookup.StringTable.GetString(3008)
                    ExcelApp.Selection.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    ExcelApp.Selection.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
                Else
                    ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Range(ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(起始行, 偏差列), ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(r + 1, 偏差列)).Select()
                    ExcelApp.Selection.NumberFormatLocal = StringLookup.StringTable.GetString(3174)
                    ExcelApp.Selection.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    ExcelApp.Selection.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
                End If

                ' Readings are converted to millimetres in place, for example 2.345 to 2345. Blank
                ' cells are skipped, so rows without that reading stay empty.
                If 读数单位 <> 1 Then
                    ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Range(ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(起始行, 后视列), ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(r + 1, 后视列)).Select()
                    ExcelApp.Selection.NumberFormatLocal = StringLookup.StringTable.GetString(3180)
                    For Each 单元格 In ExcelApp.Selection
                        If CStr(单元格.Value) <> "" Then 单元格.Value = 单元格.Value * 1000
                    Next
                    ' When intermediate and foresight share a column, it is scaled only once.
                    ' Scaling it under both names would multiply those readings by 1,000,000.
                    If 中视列 = 前视列 Then
                        ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Range(ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(起始行, 中视列), ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(r + 1, 中视列)).Select()
                        ExcelApp.Selection.NumberFormatLocal = StringLookup.StringTable.GetString(3180)
                        For Each 单元格 In ExcelApp.Selection
                            If CStr(单元格.Value) <> "" Then 单元格.Value = 单元格.Value * 1000
                        Next
                    Else
                        ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Range(ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(起始行, 中视列), ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(r + 1, 中视列)).Select()
                        ExcelApp.Selection.NumberFormatLocal = StringLookup.StringTable.GetString(3180)
                        For Each 单元格 In ExcelApp.Selection
                            If CStr(单元格.Value) <> "" Then 单元格.Value = 单元格.Value * 1000
                        Next
                        ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Range(ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(起始行, 前视列), ExcelApp.Sheets(StringLookup.StringTable.GetString(2258)).Cells(r + 1, 前视列)).Select()
                        ExcelApp.Selection.NumberFormatLocal = StringLookup.StringTable.GetString(3180)
                        For Each 单元格 In ExcelApp.Selection
                            If CStr(单元格.Value) <> "" Then 单元格.Value = 单元格.Value * 1000
                        Next
                    End If
                End If

                清除编辑区表格()
            End If
        End If

    End Sub

End Class
