Imports Qcal
Imports System.Xml.Linq
Imports Qcal.IRMA

''' <summary>
''' Drives the main window the way a user does, through PerformClick on its buttons, and reads the
''' results from its text boxes, grid and graph.
''' </summary>
Public Class FormTests

    <Fact>
    Public Sub StartShowsTheDoseResponseSampleData()
        ' A new window starts in dose-response mode with the nine sample rows loaded, the graph
        ' titled but empty, and export and modeling disabled until a fit has run.
        Using form = ShowMainForm()
            Assert.Equal("QCal - Dose Response", form.Text)
            Assert.Equal(9, form.dgDosis.RowCount)
            Assert.Equal("Dose", form.dgTxtXvalues.HeaderText)
            Assert.Equal("Binary Logistic Regression", form.graphPanel.GraphPane.Title.Text)
            Assert.Equal("Log(Dose)", form.graphPanel.GraphPane.XAxis.Title.Text)
            Assert.Empty(form.graphPanel.GraphPane.CurveList)
            Assert.True(form.btnOK.Enabled)
            Assert.False(form.tsbExcelCreate.Enabled)
            Assert.False(form.btnModeling.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub OkFitsTheDoseResponseSample()
        Using form = ShowMainForm()
            Dim graphPainted = False
            ' The flag is read straight after the click with no DoEvents, so it holds only if the
            ' graph is painted while the OK handler itself runs.
            AddHandler form.graphPanel.Paint, Sub() graphPainted = True
            form.btnOK.PerformClick()
            Assert.True(graphPainted)
            ' These are the coefficients of the weighted grouped fit in StatisticsTests; each Z
            ' value is estimate over standard error, 4.8471 / 0.5434 = 8.92.
            Assert.Equal("4.8471", form.txtIntercept.Text)
            Assert.Equal("0.5434", form.txtInterceptStdError.Text)
            Assert.Equal("8.9198", form.txtInterceptZValue.Text)
            Assert.Equal("2.1827", form.txtSlope.Text)
            Assert.Equal("0.2197", form.txtSlopeStdError.Text)
            Assert.Equal("9.9353", form.txtSlopeZvalue.Text)
            ' Log LD50 is -b0 / b1 = -4.8471 / 2.1827 = -2.2207, and LD50 is its exponential,
            ' 0.1085.
            Assert.Equal("-2.2207", form.txtLogLX50.Text)
            Assert.Equal("0.1085", form.txtLX50.Text)
            Assert.Equal("-2.3260", form.txtLX50ConIntLL.Text)
            Assert.Equal("-2.1154", form.txtLX50ConIntUL.Text)
            ' Log LD90 solves b0 + b1 x = ln 9: (2.1972 - 4.8471) / 2.1827 = -1.2140, whose
            ' exponential is 0.2970.
            Assert.Equal("-1.2140", form.txtLogLX90.Text)
            Assert.Equal("0.2970", form.txtLX90.Text)
            Assert.Equal("-1.4718", form.txtLX90ConfIntLL.Text)
            Assert.Equal("-0.9563", form.txtLX90ConfIntUL.Text)
            Dim curves = form.graphPanel.GraphPane.CurveList
            Assert.Equal({"Experimental", "Adjusted Model"}, curves.Select(Function(c) c.Label.Text).ToArray())
            Assert.Equal(9, curves(0).Points.Count)
            Assert.True(form.tsbExcelCreate.Enabled)
            Assert.True(form.btnModeling.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TimeResponseButtonSwitchesModeAndOkFitsTheTimeSample()
        Using form = ShowMainForm()
            form.tsbTimeResponse.PerformClick()
            Assert.Equal("QCal - Time Response", form.Text)
            Assert.Equal("Minutes", form.dgTxtXvalues.HeaderText)
            Assert.Equal("LT/KDT50", form.lblX50.Text)
            ' Time mode loads its own six-row sample and relabels the X column and the LD
            ' captions.
            Assert.Equal(6, form.dgDosis.RowCount)
            Assert.Equal("Log(Minutes)", form.graphPanel.GraphPane.XAxis.Title.Text)
            form.btnOK.PerformClick()
            Assert.Equal("-11.3012", form.txtIntercept.Text)
            Assert.Equal("1.3956", form.txtInterceptStdError.Text)
            Assert.Equal("2.9686", form.txtSlope.Text)
            Assert.Equal("0.3745", form.txtSlopeStdError.Text)
            ' Here log LT50 is 11.3012 / 2.9686 = 3.8069, its exponential 45.0092 minutes, and log
            ' LT90 is (2.1972 + 11.3012) / 2.9686 = 4.5470.
            Assert.Equal("45.0092", form.txtLX50.Text)
            Assert.Equal("3.8069", form.txtLogLX50.Text)
            Assert.Equal("3.7167", form.txtLX50ConIntLL.Text)
            Assert.Equal("3.8971", form.txtLX50ConIntUL.Text)
            Assert.Equal("94.3498", form.txtLX90.Text)
            Assert.Equal("4.5470", form.txtLogLX90.Text)
            Assert.Equal("4.3225", form.txtLX90ConfIntLL.Text)
            Assert.Equal("4.7715", form.txtLX90ConfIntUL.Text)
            ' Going back reloads the dose sample and clears the fit, which disables export again.
            form.tsbDoseResponse.PerformClick()
            Assert.Equal("QCal - Dose Response", form.Text)
            Assert.Equal(9, form.dgDosis.RowCount)
            Assert.Empty(form.graphPanel.GraphPane.CurveList)
            Assert.False(form.tsbExcelCreate.Enabled)
        End Using
    End Sub
End Class

Public Class GridTests

    <Fact>
    Public Sub EditThenEditAgainLocksTheChangedGrid()
        Using form = ShowMainForm()
            ' The first press unlocks the grid, adds the new-row line (9 rows plus 1) and disables
            ' OK and export while editing.
            form.tsbGridEdit.PerformClick()
            Assert.False(form.dgDosis.ReadOnly)
            Assert.Equal(10, form.dgDosis.RowCount)
            Assert.False(form.btnOK.Enabled)
            Assert.False(form.tsbExcelCreate.Enabled)
            ' The indexer takes the column first, so this is the second column of the third row.
            form.dgDosis.CurrentCell = form.dgDosis(1, 2)
            Assert.True(form.dgDosis.BeginEdit(True))
            form.dgDosis.EditingControl.Text = "11"
            form.dgDosis.EndEdit()

            ' The second press locks the grid again, drops the new-row line back to 9 rows, keeps
            ' the typed value as the string 11 and re-enables OK.
            form.tsbGridEdit.PerformClick()
            Assert.Equal("11", form.dgDosis(1, 2).Value)
            Assert.True(form.dgDosis.ReadOnly)
            Assert.False(form.dgDosis.AllowUserToAddRows)
            Assert.Equal(9, form.dgDosis.RowCount)
            Assert.True(form.btnOK.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub EraseEmptiesTheGrid()
        Using form = ShowMainForm()
            form.tsbErase.PerformClick()
            Assert.Equal(0, form.dgDosis.RowCount)

            ' Copy and Ctrl+V on the erased grid find no cell and leave it empty.
            Clipboard.SetText("0.3" & vbTab & "50" & vbTab & "60" & vbLf & "0.4" & vbTab & "55" & vbTab & "60" & vbLf)
            form.tsbGridCopy.PerformClick()
            Raise(form.dgDosis, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.V))
            Assert.Equal(0, form.dgDosis.RowCount)
        End Using
    End Sub

    Private Shared Function GridRows(grid As DataGridView) As String()
        ' Joins each row's cell values with spaces, so a row reads like the clipboard line it came
        ' from.
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join(" ", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))).ToArray()
    End Function

    ''' <summary>
    ''' Presses OK and compares intercept, its SE, slope, its SE, LD50 and log LD50.
    ''' </summary>
    Private Shared Sub AssertOkFits(form As frmQCal, ParamArray expected As String())
        form.btnOK.PerformClick()
        Assert.Equal(expected, {form.txtIntercept.Text, form.txtInterceptStdError.Text, form.txtSlope.Text,
                                form.txtSlopeStdError.Text, form.txtLX50.Text, form.txtLogLX50.Text})
    End Sub

    <Fact>
    Public Sub CopyThenPasteGivesBackTheSelectedRows()
        Using form = ShowMainForm()
            ' Rows 6 and 7 are the 0.1 and 0.15 doses of the sample; the toolbar paste then
            ' replaces the whole grid with what was copied, so only those two rows remain.
            form.dgDosis.ClearSelection()
            For Each row In {6, 7}
                For Each col In {0, 1, 2}
                    form.dgDosis(col, row).Selected = True
                Next
            Next
            form.tsbGridCopy.PerformClick()
            form.tsbPaste.PerformClick()
            Assert.Equal({"0.1 36 60", "0.15 42 60"}, GridRows(form.dgDosis))
        End Using
    End Sub

    <Fact>
    Public Sub PasteOfSpreadsheetTextGivesItsRowsAndOkFitsThem()
        Using form = ShowMainForm()
            ' Four tab-separated lines of dose, dead and batch, each ending in CR LF; the fit
            ' gives log LD50 = 1.6364 / 2.1998 = 0.7439, whose exponential is 2.1041.
            Clipboard.SetText("0.5" & vbTab & "1" & vbTab & "25" & vbCrLf & "1" & vbTab & "4" & vbTab & "25" & vbCrLf &
                              "2" & vbTab & "12" & vbTab & "25" & vbCrLf & "4" & vbTab & "20" & vbTab & "25" & vbCrLf)
            form.tsbPaste.PerformClick()
            Assert.Equal({"0.5 1 25", "1 4 25", "2 12 25", "4 20 25"}, GridRows(form.dgDosis))
            AssertOkFits(form, "-1.6364", "0.3768", "2.1998", "0.4329", "2.1041", "0.7439")
        End Using
    End Sub

    <Fact>
    Public Sub CtrlVWritesFromTheCurrentCellAndStopsAtTheLastLineEnd()
        Using form = ShowMainForm()
            ' Ctrl+V writes from the current cell at row 5 over rows 5 and 6 in place; rows before
            ' and after stay as they were, and the line end after the last line adds no row.
            Clipboard.SetText("0.3" & vbTab & "50" & vbTab & "60" & vbLf & "0.4" & vbTab & "55" & vbTab & "60" & vbLf)
            form.dgDosis.CurrentCell = form.dgDosis(0, 5)
            Raise(form.dgDosis, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.V))
            Assert.Equal({"0.07 16 60", "0.3 50 60", "0.4 55 60", "0.15 42 60", "0.2 42 60"}, GridRows(form.dgDosis).Skip(4).ToArray())
            AssertOkFits(form, "4.2880", "0.3725", "2.0320", "0.1628", "0.1212", "-2.1102")
        End Using
    End Sub

    <Fact>
    Public Sub GetGridDataConvertsColumnsAndSkipsTheNewRow()
        Using form = ShowMainForm()
            form.tsbErase.PerformClick()
            form.tsbGridEdit.PerformClick()
            form.dgDosis.Rows.Add("0.5", "4.5", "10")
            form.dgDosis.Rows.Add("2", "5.5", "10")
            ' The column argument counts from 1: 1 reads the dose column and 2 the dead column,
            ' since the cells added above hold 0.5 and 4.5 in columns 0 and 1; True goes with the
            ' Double result here and no flag with the Integer one.
            Dim doses As Double() = form.getGridData(1, True)
            Dim dead As Integer() = form.getGridData(2)
            ' One slot more than the rows, left at 0; fractions round to even.
            Assert.Equal({0.5, 2.0, 0.0}, doses)
            Assert.Equal({4, 6, 0}, dead)
        End Using
    End Sub
End Class

Public Class ResultTests

    ''' <summary>
    ''' Every element of the exported workbook lives in this namespace, so each lookup below
    ''' qualifies its name with it.
    ''' </summary>
    Private Shared ReadOnly ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"

    ''' <summary>
    ''' Writes the table to a temporary file, loads it and deletes the file, then returns each Row
    ''' as the text of its cells' Data elements in order.
    ''' </summary>
    Private Shared Function ExportedRows(table As DataTable) As List(Of String())
        Dim path = IO.Path.GetTempFileName()
        Qcal.DDSS.CreateXMLSS(path, "IRMA outfile", table)
        Dim book = XDocument.Load(path)
        File.Delete(path)
        Assert.Equal("IRMA outfile", book.Root.Element(ss + "Worksheet").Attribute(ss + "Name").Value)
        Return book.Descendants(ss + "Row").Select(Function(r) r.Elements(ss + "Cell").Select(Function(c) c.Element(ss + "Data").Value).ToArray()).ToList()
    End Function

    <Fact>
    Public Sub ExportWritesTheFitOfEitherModeAsAWorkbook()
        Using form = ShowMainForm()
            form.btnOK.PerformClick()
            Dim rows = ExportedRows(DirectCast(PrivateField(form, "myDoseResExp"), IRDoseResponseExp).MakeOutputDataTable())
            Assert.Equal({"IRMA", "Dose", "Dead", "Batch", "D", "E", "logDose", "yTest", "yAdjusted"}, rows(0))
            ' A header, one row per sample row, an empty row and ten statistics rows: 1 + 9 + 1 +
            ' 10 = 21.
            Assert.Equal(1 + 9 + 1 + 10, rows.Count)
            ' Row 7 is the seventh sample row, dose 0.1 with 36 dead of 60; the first column stays
            ' blank in data rows.
            Assert.Equal({"", "0.1", "36", "60"}, rows(7).Take(4).ToArray())
            Assert.Equal(60.0, CDbl(rows(7)(7)))
            Assert.All(rows(10), Sub(cell) Assert.Equal("", cell))
            ' From row 11 on, each statistic has its label in column 0 and its value in column 1.
            Assert.Equal({"Intercept", "Slope", "LC50", "LC90", "b0 SE", "b0 Z val", "b0 pval", "b1 SE", "b1 Z val", "b1 pval"},
                         rows.Skip(11).Select(Function(r) r(0)).ToArray())
            Assert.Equal(4.8471, CDbl(rows(11)(1)), 4)
            ' The LC50 row holds the log value, -2.2207, not the 0.1085 the window shows as LD50.
            Assert.Equal(-2.2207, CDbl(rows(13)(1)), 4)

            form.tsbTimeResponse.PerformClick()
            form.btnOK.PerformClick()
            ' For the first row, 10 minutes, -11.3012 + 2.9686 ln 10 is about -4.466, whose
            ' logistic is about 0.01137, which the table writes as 1.137 percent.
            rows = ExportedRows(DirectCast(PrivateField(form, "myTimeResExp"), IRTimeResponseExp).MakeOutputDataTable())
            ' Six time rows give 1 + 6 + 1 + 10 = 18, and the third statistic, at row 10, is
            ' labelled LT50 in this mode.
            Assert.Equal(1 + 6 + 1 + 10, rows.Count)
            Assert.Equal("LT50", rows(10)(0))
            ' Fitted mortality at 10 minutes, on the log scale the model was fitted on.
            Assert.Equal(1.137, CDbl(rows(1)(8)), 3)
        End Using
    End Sub

    <Fact>
    Public Sub CustomValuesSolveTheModelForTheSliderValue()
        Using form = ShowMainForm()
            form.btnOK.PerformClick()
            ' The dialog opens at response 0.5 and shows the log dose that solves b0 + b1 x =
            ' logit 0.5 = 0, so -4.8471 / 2.1827 = -2.2207.
            Using stats As New frmQCalStats(PrivateField(form, "myDoseResExp"), 0)
                stats.Tag = 0
                stats.Show()
                Assert.Equal("Custom Value", stats.Text)
                Assert.Equal(4.8471, CDbl(stats.txtB0.Text), 4)
                Assert.Equal(2.1827, CDbl(stats.txtB1.Text), 4)
                Assert.Equal("0.5", stats.txtXValue.Text)
                Assert.Equal(-2.2207, CDbl(stats.txtYAdjValue.Text), 4)

                ' Setting Value does not raise the TrackBar's Scroll event, which only user action
                ' raises, so OnScroll is called to make the dialog react as to a drag; 90 becomes
                ' response 0.9 and log dose (ln 9 - 4.8471) / 2.1827 = -1.214.
                stats.tbrResponseValue.Value = 90
                Raise(stats.tbrResponseValue, "OnScroll", EventArgs.Empty)
                Assert.Equal("0.9", stats.txtXValue.Text)
                Assert.Equal(-1.214, CDbl(stats.txtYAdjValue.Text), 4)
            End Using

            ' Where the decimal separator is a comma, the dialog opens at 0,5 all the same.
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            ' The culture belongs to the thread the other tests share, so the Finally block
            ' restores the old one even when an assertion fails.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                Using stats As New frmQCalStats(PrivateField(form, "myDoseResExp"), 0)
                    stats.Show()
                    Assert.Equal(-2.2207, CDbl(stats.txtYAdjValue.Text), 4)
                End Using
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CancelClosesTheProgram()
        Using form = ShowMainForm()
            ' Cancel closes the window, which disposes it; the Using block then disposes it a
            ' second time, which a disposed form permits.
            form.btnCancel.PerformClick()
            Assert.True(form.IsDisposed)
        End Using
    End Sub
End Class
