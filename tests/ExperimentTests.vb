Imports System.Xml.Linq
Imports Qcal
Imports Qcal.IRMA

Public Class ExperimentTests

    ''' <summary>
    ''' Each call makes a fresh, uniquely named folder holding the two subfolders the reports are
    ''' read back from, and points the global report route at it with a trailing separator. The
    ''' route is process-wide state, and the assembly attribute in FormHelpers runs tests one at a
    ''' time, so no other test moves it mid-run.
    ''' </summary>
    Private Shared Function ReportFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(folder, "xml_datasources"))
        Directory.CreateDirectory(Path.Combine(folder, "report_resources"))
        mdlGlobals.sReportRoute = folder & Path.DirectorySeparatorChar
        Return folder
    End Function

    ''' <summary>
    ''' Opens the graph through System.Drawing, which under Mono takes the path exactly as written.
    ''' </summary>
    Private Shared Sub AssertGraphWritten(folder As String, name As String)
        Using graph As New Drawing.Bitmap(Path.Combine(folder, "report_resources\" & name))
            ' RawFormat checks that the file content is a PNG, not only that its name ends that
            ' way.
            Assert.Equal(Drawing.Imaging.ImageFormat.Png, graph.RawFormat)
            Assert.Equal(New Drawing.Size(400, 300), graph.Size)
        End Using
    End Sub

    Private Shared Sub AssertNamesHoldToday(ParamArray names As String())
        Assert.All(names, Sub(name) Assert.Contains(Date.Today.ToString("yyyy-MM-dd"), name))
    End Sub

    <Fact>
    Public Sub DoseResponseReportFilesAndSuccessArray()
        Dim folder = ReportFolder()
        ' Dead over batch gives 1/4, 2/4 and 3/4, the 25, 50 and 75 percent read back below; with
        ' intercept 0 and slope 1.5 the logit is 1.5 ln(dose).
        Dim exp As New IRDoseResponseExp With {.iNumDoses = 3, .dDose = {0.5, 1, 2}, .iDead = {1, 2, 3},
            .iBatch = {4, 4, 4}, .dModelIntercept = 0, .dModelSlope = 1.5}
        exp.CalculateLogOfDose()
        exp.MakeDoseSuccesArray()
        exp.WriteReportFiles()

        Dim data = XDocument.Load(Path.Combine(folder, "xml_datasources", exp.xmlDatasetFileName))
        Dim time = data.Root.Element("Experiment").Element("Time")
        ' LC50 is where the logit is 0: 1.5 ln(dose) = 0 gives dose 1.
        Assert.Equal(1.0, CDbl(time.Element("LC50").Value))
        ' LC90 is where the logit is ln 9, odds of 9 to 1: ln(dose) = 2.197 / 1.5 = 1.465, a dose
        ' of about 4.327 after rounding to three places.
        Assert.Equal(Math.Round(Math.Exp(Math.Log(9) / 1.5), 3), CDbl(time.Element("LC90").Value))
        Assert.Equal({"0.5", "1", "2"}, time.Elements("Details").Select(Function(d) d.Element("Dosage").Value).ToArray())
        Assert.Equal({"25", "50", "75"}, time.Elements("Details").Select(Function(d) d.Element("Percent").Value).ToArray())
        AssertGraphWritten(folder, exp.pngGraphFileName)
        AssertNamesHoldToday(exp.xmlDatasetFileName, exp.pngGraphFileName)

        Dim individuals = Path.Combine(folder, "individuals.txt")
        exp.WriteDoseSuccesArrayToFile(individuals)
        Dim lines = File.ReadAllLines(individuals)
        ' One line per individual: three doses with a batch of 4 each give 12.
        Assert.Equal(12, lines.Length)
        ' Within a dose the dead come first as 1 and the survivors follow as 0, so dose 0.5 with 1
        ' dead of 4 gives one 1 and three 0.
        Assert.Equal({"0.5,1", "0.5,0", "0.5,0", "0.5,0", "1,1", "1,1", "1,0"}, lines.Take(7).ToArray())
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub TimeResponseReportFilesAndSuccessArray()
        Dim folder = ReportFolder()
        ' Intercept -2 ln 15 with slope 2 puts logit 0 at ln t = ln 15, so LT50 is 15;
        ' CalculateLogOfDose is not called in this mode.
        Dim exp As New IRTimeResponseExp With {.iNumTimeIntervals = 2, .dTime = {10, 20}, .iDead = {1, 3},
            .iBatch = {5, 5}, .dModelIntercept = -2 * Math.Log(15), .dModelSlope = 2}
        exp.MakeDoseSuccesArray()
        exp.WriteReportFiles()

        Dim time = XDocument.Load(Path.Combine(folder, "xml_datasources", exp.xmlDatasetFileName)).Root.Element("Experiment").Element("Time")
        Assert.Equal(15.0, CDbl(time.Element("LC50").Value))
        Assert.Equal({"10", "20"}, time.Elements("Details").Select(Function(d) d.Element("Time").Value).ToArray())
        ' 1 of 5 and 3 of 5 dead give 20 and 60 percent.
        Assert.Equal({"20", "60"}, time.Elements("Details").Select(Function(d) d.Element("Percent").Value).ToArray())
        AssertGraphWritten(folder, exp.pngGraphFileName)
        AssertNamesHoldToday(exp.xmlDatasetFileName, exp.pngGraphFileName)

        Dim individuals = Path.Combine(folder, "individuals.txt")
        exp.WriteDoseSuccesArrayToFile(individuals)
        Assert.Equal({"10,1", "10,0", "10,0", "10,0", "10,0", "20,1", "20,1", "20,1", "20,0", "20,0"}, File.ReadAllLines(individuals))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub SuccessArraysExpandGroupedCountsPerIndividual()
        ' Doses 1 and 5 with batches 3 and 2 expand to five observations: one 1 and two 0 at dose
        ' 1, then two 1 at dose 5.
        Dim dose As New IRDoseResponseExp With {.iNumDoses = 2, .dDose = {1, 5}, .iDead = {1, 2}, .iBatch = {3, 2}}
        dose.MakeDoseSuccesArray()
        Assert.Equal(5, dose.doseSuccesArray.iNumObs)
        Assert.Equal({1.0, 1, 1, 5, 5}, dose.doseSuccesArray.dX)
        Assert.Equal({1, 0, 0, 1, 1}, dose.doseSuccesArray.dY)

        ' An interval with no deaths still yields its single individual, as a 0.
        Dim time As New IRTimeResponseExp With {.iNumTimeIntervals = 2, .dTime = {10, 20}, .iDead = {0, 2}, .iBatch = {1, 3}}
        time.MakeDoseSuccesArray()
        Assert.Equal(4, time.TimeSuccesArray.iNumObs)
        Assert.Equal({10.0, 20, 20, 20}, time.TimeSuccesArray.dX)
        Assert.Equal({0, 1, 1, 0}, time.TimeSuccesArray.dY)
    End Sub

    <Fact>
    Public Sub SpreadsheetCellTypesFollowColumnAndValue()
        ' The type follows both the column type and the value: numbers give Number, DBNull gives
        ' String, NaN and infinity give Error, and so do a Long column and a missing value.
        Dim table As New DataTable
        table.Columns.Add("n", GetType(Integer))
        table.Columns.Add("x", GetType(Double))
        table.Columns.Add("s", GetType(String))
        table.Columns.Add("l", GetType(Long))
        Assert.Equal("Number", Qcal.DDSS.GetXMLSSDataType(table.Columns("n"), 3))
        Assert.Equal("Number", Qcal.DDSS.GetXMLSSDataType(table.Columns("x"), 0.25))
        Assert.Equal("String", Qcal.DDSS.GetXMLSSDataType(table.Columns("x"), DBNull.Value))
        Assert.Equal("String", Qcal.DDSS.GetXMLSSDataType(table.Columns("s"), "a"))
        Assert.Equal("Error", Qcal.DDSS.GetXMLSSDataType(table.Columns("x"), Double.NaN))
        Assert.Equal("Error", Qcal.DDSS.GetXMLSSDataType(table.Columns("x"), Double.PositiveInfinity))
        Assert.Equal("Error", Qcal.DDSS.GetXMLSSDataType(table.Columns("l"), 5L))
        Assert.Equal("Error", Qcal.DDSS.GetXMLSSDataType(table.Columns("n"), Nothing))
    End Sub

    <Fact>
    Public Sub EpiWeeksPolygonsAndTheBlankedDatePicker()
        ' 2014 has 53 epi weeks; 2019 ends in week 1 of 2020.
        Assert.Equal(53, Qcal.DDSS.EpidemiologicalWeek(#12/31/2014#))
        Assert.Equal(1, Qcal.DDSS.EpidemiologicalWeek(#12/31/2019#))
        ' A counter-clockwise square, and a triangle a thousandth of a degree across.
        Assert.True(Qcal.DDSS.InsidePolygon("0.5@0.5", "0,0@1,0@1,1@0,1"))
        ' A point is written x@y, while polygon vertices are x,y pairs separated by @; x = 2 lies
        ' to the right of the unit square.
        Assert.False(Qcal.DDSS.InsidePolygon("2@0.5", "0,0@1,0@1,1@0,1"))
        ' The point is inside because 0.0002 + 0.0002 is below the 0.001 of the hypotenuse, so
        ' this holds only if such small coordinates come through parsing and the crossing test
        ' intact.
        Assert.True(Qcal.DDSS.InsidePolygon("0.0002@0.0002", "0,0@0.001,0@0,0.001"))
        Using picker As New DateTimePicker With {.Format = DateTimePickerFormat.Short}
            ' Delete blanks the picker through a single-space custom format; a digit key such as 1
            ' sets the Short format back.
            Qcal.DDSS.NullifyDateTimePicker(picker, Keys.Delete)
            Assert.Equal(" ", picker.CustomFormat)
            Qcal.DDSS.NullifyDateTimePicker(picker, Keys.D1)
            Assert.Equal(DateTimePickerFormat.Short, picker.Format)
        End Using
    End Sub
End Class
