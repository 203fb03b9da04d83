Imports Qcal

Public Class FormTests

    <Fact>
    Public Sub StartShowsTheDoseResponseSampleData()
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
            form.btnOK.PerformClick()
            Assert.Equal("4.8471", form.txtIntercept.Text)
            Assert.Equal("0.5434", form.txtInterceptStdError.Text)
            Assert.Equal("8.9198", form.txtInterceptZValue.Text)
            Assert.Equal("2.1827", form.txtSlope.Text)
            Assert.Equal("0.2197", form.txtSlopeStdError.Text)
            Assert.Equal("9.9353", form.txtSlopeZvalue.Text)
            Assert.Equal("-2.2207", form.txtLogLX50.Text)
            Assert.Equal("0.1085", form.txtLX50.Text)
            Assert.Equal("-2.3260", form.txtLX50ConIntLL.Text)
            Assert.Equal("-2.1154", form.txtLX50ConIntUL.Text)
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
            Assert.Equal(6, form.dgDosis.RowCount)
            Assert.Equal("Log(Minutes)", form.graphPanel.GraphPane.XAxis.Title.Text)
            form.btnOK.PerformClick()
            Assert.Equal("-11.3012", form.txtIntercept.Text)
            Assert.Equal("1.3956", form.txtInterceptStdError.Text)
            Assert.Equal("2.9686", form.txtSlope.Text)
            Assert.Equal("0.3745", form.txtSlopeStdError.Text)
            Assert.Equal("45.0092", form.txtLX50.Text)
            Assert.Equal("3.8069", form.txtLogLX50.Text)
            Assert.Equal("3.7167", form.txtLX50ConIntLL.Text)
            Assert.Equal("3.8971", form.txtLX50ConIntUL.Text)
            Assert.Equal("94.3498", form.txtLX90.Text)
            Assert.Equal("4.5470", form.txtLogLX90.Text)
            Assert.Equal("4.3225", form.txtLX90ConfIntLL.Text)
            Assert.Equal("4.7715", form.txtLX90ConfIntUL.Text)
            form.tsbDoseResponse.PerformClick()
            Assert.Equal("QCal - Dose Response", form.Text)
            Assert.Equal(9, form.dgDosis.RowCount)
            Assert.False(form.tsbExcelCreate.Enabled)
        End Using
    End Sub
End Class

Public Class GridTests

    <Fact>
    Public Sub EditThenEditAgainLocksTheChangedGrid()
        Using form = ShowMainForm()
            form.tsbGridEdit.PerformClick()
            Assert.False(form.dgDosis.ReadOnly)
            Assert.Equal(10, form.dgDosis.RowCount)
            Assert.False(form.btnOK.Enabled)
            Assert.False(form.tsbExcelCreate.Enabled)
            form.dgDosis.CurrentCell = form.dgDosis(1, 2)
            Assert.True(form.dgDosis.BeginEdit(True))
            form.dgDosis.EditingControl.Text = "11"
            form.dgDosis.EndEdit()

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
        End Using
    End Sub

    <Fact>
    Public Sub CopyAndPasteGoThroughTheClipboard()
        Using form = ShowMainForm()
            form.dgDosis.ClearSelection()
            form.dgDosis(0, 6).Selected = True
            form.dgDosis(1, 6).Selected = True
            form.tsbGridCopy.PerformClick()
            Assert.Equal("0.1" & vbTab & "36", Clipboard.GetText().Trim())

            Clipboard.SetText("0.5" & vbTab & "3" & vbTab & "20" & vbCrLf & "1" & vbTab & "9" & vbTab & "20")
            form.tsbPaste.PerformClick()
            Assert.Equal(2, form.dgDosis.RowCount)
            Assert.Equal({"0.5", "3", "20", "1", "9", "20"},
                         {form.dgDosis(0, 0).Value, form.dgDosis(1, 0).Value, form.dgDosis(2, 0).Value,
                          form.dgDosis(0, 1).Value, form.dgDosis(1, 1).Value, form.dgDosis(2, 1).Value})

            ' Ctrl+V writes from the current cell on, adding rows as it needs them.
            Clipboard.SetText("7" & vbTab & "1" & vbTab & "10" & vbCrLf & "8" & vbTab & "2" & vbTab & "10")
            form.dgDosis.CurrentCell = form.dgDosis(0, 1)
            Raise(form.dgDosis, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.V))
            Assert.Equal("0.5", form.dgDosis(0, 0).Value)
            Assert.Equal({7.0, 1, 10, 8, 2, 10},
                         {CDbl(form.dgDosis(0, 1).Value), CDbl(form.dgDosis(1, 1).Value), CDbl(form.dgDosis(2, 1).Value),
                          CDbl(form.dgDosis(0, 2).Value), CDbl(form.dgDosis(1, 2).Value), CDbl(form.dgDosis(2, 2).Value)})
        End Using
    End Sub

    <Fact>
    Public Sub GetGridDataConvertsColumnsAndSkipsTheNewRow()
        Using form = ShowMainForm()
            form.tsbErase.PerformClick()
            form.tsbGridEdit.PerformClick()
            form.dgDosis.Rows.Add("0.5", "4.5", "10")
            form.dgDosis.Rows.Add("2", "5.5", "10")
            Dim doses As Double() = form.getGridData(1, True)
            Dim dead As Integer() = form.getGridData(2)
            ' One slot more than the rows, left at 0; fractions round to even.
            Assert.Equal({0.5, 2.0, 0.0}, doses)
            Assert.Equal({4, 6, 0}, dead)
        End Using
    End Sub
End Class
