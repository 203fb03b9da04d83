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
