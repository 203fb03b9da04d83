' Helpers for epidemiological week numbering, KML placemark output, point-in-polygon testing by
' summed angles, latitude/longitude to UTM conversion, SpreadsheetML export of a DataTable, INI
' file access through kernel32, and small statistics routines. Coordinates travel as strings:
' vertices are separated by "@", and the x and y of each vertex by a comma. InsidePolygon builds
' on AngleBetweenTwoLines, which combines DotProduct, CrossProductLength and ATan2. Of the XML
' routines, only CreateXMLSS creates and closes its own writer. PolygonPaint, makePlacemark and
' write_element each write into a writer that the caller owns and keeps open. State kept between
' calls is limited to the public sCurrentUser and the Static fields inside NullifyDateTimePicker.
Imports System.Xml
Imports System.Runtime.InteropServices

Namespace DDSS
Module mdlFunctions
    Public sCurrentUser As String

    ''' <summary>
    ''' ANSI profile API; it returns the number of characters copied into lpReturnedString, not
    ''' counting the terminating null. IniGet passes a String key, so it binds to this form.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
    (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal _
            lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, _
            ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias _
      "GetPrivateProfileStringA" (ByVal lpApplicationName As String, _
      ByVal lpKeyName As Integer, ByVal lpDefault As String, ByVal _
      lpReturnedString As String, ByVal nSize As Integer, ByVal _
      lpFileName As String) As Integer

    ''' <summary>
    ''' IniWrite passes a string key and a string value, so it resolves to this form.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias _
        "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, ByVal lpString As String, ByVal _
        lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias _
        "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, ByVal lpString As Integer, ByVal _
        lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias _
        "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
        ByVal lpKeyName As Integer, ByVal lpString As Integer, ByVal _
        lpFileName As String) As Integer

    Private Declare Function FileExists Lib "shlwapi.dll" Alias "PathFileExistsA" _
        (ByVal pszPath As String) As Long

    ''' <summary>
    ''' Writes &lt;sElement&gt;svalue&lt;/sElement&gt; at the writer's current position, with svalue
    ''' escaped as element text by WriteString.
    ''' </summary>
    Sub write_element(ByVal sElement As String, ByVal svalue As String, ByVal wwriter As XmlWriter)

        wwriter.WriteStartElement(sElement)
        wwriter.WriteString(svalue)
        wwriter.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Returns the Sunday on or before 4 January by stepping back DayOfWeek days, where Sunday is
    ''' 0. If 4 January is a Wednesday (3), the start is three days earlier. The start is therefore
    ''' never more than six days before 4 January.
    ''' </summary>
    Public Function dateFirstEpiDay(ByVal iYear) As Date

        Dim dtFirstEpiDate1 As New Date(iYear, 1, 4)
        Dim iDayOfWeek As Integer = dtFirstEpiDate1.DayOfWeek
        Dim tsDayOfWeek = New TimeSpan(iDayOfWeek, 0, 0, 0)
        Dim dtEpiDate1 = dtFirstEpiDate1.Subtract(tsDayOfWeek)

        Return dtEpiDate1

    End Function

    Public Function getLastEpiWeek(ByVal searchYear As Integer) As Integer

        Dim iEpiWeek As Integer = 52

        getLastEpiWeek = iEpiWeek

    End Function

    Public Function getLastEpiDay(ByVal searchYear As Integer) As Date

        Dim lastDate As New Date()

        getLastEpiDay = lastDate

    End Function

    ''' <summary>
    ''' Week 1 holds days 1 to 7 counted from dateFirstEpiDay of the date's calendar year. Day 8
    ''' starts week 2, day 364 is week 52, and days 365 to 371 are week 53 of a year that has one.
    ''' </summary>
    Public Function EpidemiologicalWeek(ByVal dtDate As Date) As Integer
        Dim fdate As Date
        Dim iEpiWeek As Integer

        Dim iYear As Integer = Year(dtDate)
        fdate = dateFirstEpiDay(iYear)
        ' Day 1 is the epi year's start itself. For example, the start plus 7 days gives 8, and
        ' Ceiling(8 / 7) = 2. Early-January dates before the start give 0 or less, which yields
        ' week 0; for example, Ceiling(-2 / 7) rounds up to 0.
        Dim idays As Integer = DateDiff(DateInterval.Day, fdate, dtDate) + 1

        Select Case idays

            Case Is < 365

                iEpiWeek = Math.Ceiling(idays / 7)

            ' Day 365 onward is week 53 until the next epi year begins, and week 1 of that year from
            ' then on.
            Case Is > 364

                If dtDate < dateFirstEpiDay(iYear + 1) Then
                    iEpiWeek = 53
                Else
                    iEpiWeek = 1
                End If

        End Select

        EpidemiologicalWeek = iEpiWeek

    End Function
    ''' <summary>
    ''' Writes one Placemark holding a Point at the centroid and a Polygon from the vertices.
    ''' sCentroid is "x@y" and sPolygon is "x1,y1@x2,y2@...@", with a trailing "@".
    ''' </summary>
    Public Sub PolygonPaint(ByVal sName As String,
                         ByVal sFileWrite As String,
                         ByVal sCentroid As String,
                         ByVal sPolygon As String,
                         ByVal xmlConfig As XmlWriterSettings,
                         ByVal xmlWrite As XmlWriter)
        Dim dX As Double = 0.0
        Dim dY As Double = 0.0
        Dim lx As Double = 0.0
        Dim ly As Double = 0.0
        Dim iCnt As Integer = 0


        xmlConfig.Indent = True
        ' For example, "1,2@3,4@" splits into three pieces, the last one empty, so the count is 2.
        Dim iNoVertex As Integer = Split(sPolygon, "@").Length - 1   'always the last one beacuse the Kml file always ends with a @

        lx = CType(Split(sCentroid, "@")(0), Double)
        ly = CType(Split(sCentroid, "@")(1), Double)

        xmlWrite.WriteStartElement("Placemark")
        xmlWrite.WriteElementString("name", sName)
        xmlWrite.WriteStartElement("MultiGeometry")

        xmlWrite.WriteStartElement("Point")
        ' Str always uses "." as the decimal separator and prefixes non-negative numbers with a
        ' space, which Trim removes. For example, -74.5 and 4.6 give "-74.5,4.6,0".
        xmlWrite.WriteElementString("coordinates", "" + Trim(Str(lx)) + "," + Trim(Str(ly)) + ",0")
        xmlWrite.WriteEndElement()

        xmlWrite.WriteStartElement("Polygon")
        xmlWrite.WriteElementString("extrude", "1")
        xmlWrite.WriteElementString("altitudeMode", "clampedToGround")
        xmlWrite.WriteStartElement("outerBoundaryIs")
        xmlWrite.WriteStartElement("LinearRing")
        xmlWrite.WriteStartElement("coordinates")
        Dim sPoint As String
        ' Each vertex becomes "x,y,0 ", so the tuples are separated by spaces inside a single
        ' coordinates element, in input order.
        While iCnt < iNoVertex
            sPoint = Split(sPolygon, "@")(iCnt)
            dX = CType(Split(sPoint, ",")(0), Double)
            dY = CType(Split(sPoint, ",")(1), Double)
            xmlWrite.WriteString(Trim(Str(dX)) + "," + Trim(Str(dY)) + ",0 ")
            iCnt = iCnt + 1
        End While
        ' These six closes unwind coordinates, LinearRing, outerBoundaryIs, Polygon, MultiGeometry
        ' and Placemark in that order. Dropping one would leave the Placemark open around whatever
        ' the caller writes next.
        xmlWrite.WriteEndElement()
        xmlWrite.WriteEndElement()
        xmlWrite.WriteEndElement()
        xmlWrite.WriteEndElement()
        xmlWrite.WriteEndElement()
        xmlWrite.WriteEndElement()
    End Sub


    ''' <summary>
    ''' Geometry arrives as ready-made KML text, and every element written here is placed in the KML
    ''' 2.1 namespace.
    ''' </summary>
    Public Sub makePlacemark(ByVal sCentroidAsKML As String, _
                             ByVal sPolygonAsKML As String, _
                             ByVal sname As String, _
                             ByVal sDescription As String, _
                             ByVal xmlConfig As XmlWriterSettings, _
                             ByVal xmlWriteKML As XmlWriter)

        Const kmlNS As String = "http://earth.google.com/kml/2.1"

        xmlWriteKML.WriteStartElement("Placemark", kmlNS)
        xmlWriteKML.WriteStartElement("name", kmlNS)  'placemark name with the date of de current period being reported
        xmlWriteKML.WriteString(sname)
        xmlWriteKML.WriteEndElement()

        xmlWriteKML.WriteStartElement("description", kmlNS)
        ' CDATA lets the description carry HTML markup without escaping it.
        xmlWriteKML.WriteCData(sDescription)
        xmlWriteKML.WriteEndElement()

        xmlWriteKML.WriteStartElement("MultiGeometry", kmlNS)
        ' WriteRaw copies the fragments unescaped and unchecked, so the output parses only if they
        ' are already well-formed KML.
        xmlWriteKML.WriteRaw(sCentroidAsKML)
        xmlWriteKML.WriteRaw(sPolygonAsKML)
        xmlWriteKML.WriteEndElement()

        xmlWriteKML.WriteEndElement()

    End Sub


    ''' <summary>
    ''' VB string comparison treats Nothing and "" as equal, so both null and empty input come back
    ''' as "".
    ''' </summary>
    Public Function fValString(ByVal sString As String) As String
        If sString = Nothing Then
            sString = ""
        End If
        fValString = sString
    End Function

    ''' <summary>
    ''' By the same Nothing/"" equality, null or empty input becomes "0". Any other text is returned
    ''' unchanged, without checking that it is numeric.
    ''' </summary>
    Public Function fValNumeric(ByVal sNumeric As String) As String

        If sNumeric = Nothing Then
            sNumeric = "0"
        End If
        fValNumeric = sNumeric

    End Function

    ''' <summary>
    ''' LatLong_to_UTM reads X as longitude and Y as latitude in degrees, and returns X as easting
    ''' and Y as northing in metres.
    ''' </summary>
    Public Structure POINTF
        Dim X As Double
        Dim Y As Double
    End Structure

    Function LatLong_to_UTM( _
            ByVal point As POINTF _
    ) As POINTF
        ' Constantes
        Dim a As Double = 6378137               'Semieje mayor en metros
        Dim b As Double = 6356752.314           'Semieje menor en metros
        Dim f As Double = 0.003352811           'achatamiento
        Dim n As Double = 1 / f
        Dim r As Double = 6367435.68            'Radio aproximado de la tierra
        Dim ko As Double
        Dim e As Double
        Dim e2 As Double
        ' Variables
        Dim A0, B0, C0, D0, E0 As Double
        Dim c, lambda2, v2, m, phi1Rad As Double
        Dim BM, BN, BB, BA, BT As Double
        Dim utmN As Double 'Coorde. norte
        Dim utmE As Double 'Coorde. este
        Dim longZona As Integer, lambda0 As Integer

        ko = 0.9996                'Factor de escala en el meridiano Central
        e = 0.081819191            'Excentricidad
        e2 = (e * e) / (1 - e * e)
        Dim nn As Double = (a - b) / (a + b)
        ' One arcsecond in radians (π / 648000); multiplying by it turns an angle in arcseconds
        ' into radians.
        Dim sin1 As Double = 4.84813681109536E-06   'Seno de un segundo de arco

        ' Series coefficients for the meridian arc length m computed below, which is the distance
        ' along the central meridian from the equator.
        A0 = a * (1 - nn + 5 * nn * nn / 4 * (1 - nn) + 81 * nn ^ 4 / 64 * (1 - nn))
        B0 = 3 * a * nn / 2 * (1 - nn - 7 * nn * nn / 8 * (1 - nn) + 55 * nn ^ 4 / 64)
        C0 = 15 * a * nn * nn / 16 * (1 - nn + 3 * nn * nn / 4 * (1 - nn))
        D0 = 35 * a * nn ^ 3 / 48 * (1 - nn + 11 * nn * nn / 16)
        E0 = 315 * a * nn ^ 4 / 51 * (1 - nn)

        ' Calculamos la Zona UTM.
        longZona = 31 + Int(point.X / 6)     'INT:parte entera del Numero

        ' Calculamos la longitud en el meridiano central de la zona UTM.
        lambda0 = 6 * longZona - 183
        ' Obtenemos la diferencia de Longitudes en segundos
        lambda2 = (point.X - lambda0) * 3600 / 10000
        ' Obtenemos la latitud en radianes
        phi1Rad = point.Y * Math.PI / 180

        ' Worked example of the zone steps above: longitude -74 gives Int(-12.33) = -13, because
        ' Int floors toward negative infinity. That yields zone 18 and central meridian -75. Then
        ' lambda2 = 1 * 3600 / 10000 = 0.36, the offset in units of 10,000 arcseconds.
        c = a * (1 - e * e) / (1 - (e * Math.Sin(phi1Rad)) ^ 2) ^ (3 / 2)
        ' Radius of curvature in the prime vertical at the given latitude.
        v2 = a / (1 - (e * Math.Sin(phi1Rad)) ^ 2) ^ (1 / 2)
        m = A0 * phi1Rad - B0 * Math.Sin(2 * phi1Rad) +
            C0 * Math.Sin(4 * phi1Rad) -
            D0 * Math.Sin(6 * phi1Rad) +
            E0 * Math.Sin(8 * phi1Rad)


        'Se calculan las coordenadas UTM
        BM = m * ko
        ' Because lambda2 is in units of 10^4 arcseconds, each factor is 10^4 raised to the power
        ' of lambda2 it multiplies. That gives 10^8 for lambda2², 10^16 for lambda2⁴, 10^4 for
        ' lambda2 and 10^12 for lambda2³.
        BN = v2 * Math.Sin(phi1Rad) * Math.Cos(phi1Rad) * (sin1 ^ 2) * ko * 100000000 / 2
        BA = (sin1 ^ 4) * v2 * Math.Sin(phi1Rad) * (Math.Cos(phi1Rad) ^ 3) / 24 * (5 - (Math.Tan(phi1Rad)) ^ 2 + 9 * e2 * (Math.Cos(phi1Rad)) ^ 2 + 4 * (e2 ^ 2) * (Math.Cos(phi1Rad)) ^ 4) * ko * 10000000000000000
        BT = v2 * Math.Cos(phi1Rad) * sin1 * ko * 10000
        BB = (sin1 * Math.Cos(phi1Rad)) ^ 3 * (v2 / 6) * (1 - (Math.Tan(phi1Rad)) ^ 2 + e2 * (Math.Cos(phi1Rad)) ^ 2) * ko * 1000000000000
        c = (lambda2 * sin1) ^ 6 * v2 * Math.Sin(phi1Rad) * (Math.Cos(phi1Rad) ^ 5) / 720 * (61 - 58 * (Math.Tan(phi1Rad) ^ 2) + (Math.Tan(phi1Rad) ^ 4) + 270 * e2 + (Math.Cos(phi1Rad) ^ 2) - 330 * e2 * (Math.Sin(phi1Rad) ^ 2)) * ko * 1.0E+24
        utmN = BM + BN * lambda2 * lambda2 + BA * (lambda2 ^ 4)

        ' South of the equator m is negative, so a 10,000,000 m false northing keeps the northing
        ' positive.
        If utmN < 0 Then
            utmN = utmN + 10000000
        End If

        ' The 500,000 m false easting puts the central meridian mid-zone, so points west of it get
        ' eastings below 500,000.
        utmE = 500000 + (BT * lambda2 + BB * (lambda2 ^ 3))

        Dim pp As POINTF
        pp.X = utmE
        pp.Y = utmN
        Return pp

    End Function

    ''' <summary>
    ''' Returns the angle of (adj, opp) in the range -π to π. An adj of zero is treated as ±π/2,
    ''' so (0, 0) gives π/2.
    ''' </summary>
    Function ATan2(ByVal opp As Double, ByVal adj As Double) As Double
        ' Our result
        Dim result As Double

        ' Prevent division by zero.
        If adj = 0 Then
            result = Math.PI / 2
        Else
            ' The absolute value is the reference angle in 0..π/2; the next two steps move it into
            ' the right quadrant. For example, opp 1 and adj -1 give π/4, then 3π/4.
            result = Math.Abs(Math.Atan(opp / adj))
        End If

        If adj < 0 Then
            result = Math.PI - result
        End If

        If opp < 0 Then
            result = (-result)
        End If

        ATan2 = result
    End Function


    ''' <summary>
    ''' Z component of (A − B) × (C − B), that is, of the vectors from B. It is positive when C lies
    ''' counterclockwise from A as seen from B.
    ''' </summary>
    Function CrossProductLength( _
        ByVal Ax As Double, ByVal Ay As Double, _
        ByVal Bx As Double, ByVal By As Double, _
        ByVal Cx As Double, ByVal Cy As Double) As Double
        ' Get the vectors' coordinates.
        Dim BAx As Double = Ax - Bx
        Dim BAy As Double = Ay - By
        Dim BCx As Double = Cx - Bx
        Dim BCy As Double = Cy - By

        ' Calculate the Z coordinate of the cross product.
        CrossProductLength = BAx * BCy - BAy * BCx
    End Function

    ''' <summary>
    ''' Dot product of the same two vectors from B; together with the cross product it fixes the
    ''' signed angle at B.
    ''' </summary>
    Function DotProduct( _
        ByVal Ax As Double, ByVal Ay As Double, _
        ByVal Bx As Double, ByVal By As Double, _
        ByVal Cx As Double, ByVal Cy As Double) As Double
        ' Get the vectors' coordinates.
        Dim BAx As Double = Ax - Bx
        Dim BAy As Double = Ay - By
        Dim BCx As Double = Cx - Bx
        Dim BCy As Double = Cy - By

        ' Calculate the dot product.
        DotProduct = BAx * BCx + BAy * BCy
    End Function

    ''' <summary>
    ''' The corner is the second pair (X1, y1), because both helpers treat their middle point as B.
    ''' For example, corner (0,0) with (1,0) first and (0,1) second gives dot 0, cross 1, and ATan2
    ''' returns π/2.
    ''' </summary>
    Function AngleBetweenTwoLines(ByVal Xcomon As Double, ByVal yComon As Double, _
                                   ByVal X1 As Double, ByVal y1 As Double, _
                                   ByVal X2 As Double, ByVal Y2 As Double) As Double
        Dim dot_product As Double = DotProduct(Xcomon, yComon, X1, y1, X2, Y2)
        Dim cross_product As Double = CrossProductLength(Xcomon, yComon, X1, y1, X2, Y2)
        ' Calculate the angle.
        AngleBetweenTwoLines = ATan2(cross_product, dot_product)
    End Function

    ''' <summary>
    ''' Winding test that sums the signed angle each edge subtends at the point. The sum is near 2π
    ''' for a point inside a counterclockwise ring and near 0 outside. sPoint is "x@y" and sPolygon
    ''' is "x1,y1@x2,y2@..."; every vertex piece goes through CType and must parse as a number.
    ''' </summary>
    Function InsidePolygon(ByVal sPoint As String, ByVal sPolygon As String) As Boolean

        Dim X1 As Double, Y1 As Double, X2 As Double, Y2 As Double
        Dim counter As Integer = 0
        Dim c As Double = 0.0, a, b, Dif As Double
        Dim dAngleSum As Double = 0.0
        Dim pArray(1) As String
        ' Val reads a leading number, ignores any rest and returns 0 for text with none. This
        ' differs from the CType used for the vertices.
        Dim xp As Double = Val(Split(sPoint, "@")(0))
        Dim yp As Double = Val(Split(sPoint, "@")(1))

        pArray = Split(sPolygon, "@")

        Dim N As Integer = pArray.Length

        Dim pi, pj As Double

        ' The first vertex is kept so the closing edge back to it can be added after the loop.
        X1 = CType(Split(pArray(0), ",")(0), Double)
        Y1 = CType(Split(pArray(0), ",")(1), Double)

        While counter < N - 1
            pi = CType(Split(pArray(counter), ",")(0), Double)
            pj = CType(Split(pArray(counter), ",")(1), Double)

            X2 = CType(Split(pArray(counter + 1), ",")(0), Double)
            Y2 = CType(Split(pArray(counter + 1), ",")(1), Double)

            a = 0.0
            b = 0.0
            c = 0.0

            ' The angle each edge subtends at the test point.
            Dif = AngleBetweenTwoLines(pi, pj, xp, yp, X2, Y2)

            dAngleSum += Dif

            counter = counter + 1

        End While
        ' Adds the angle that the edge from the last vertex back to the first subtends, closing the
        ' ring.
        Dif = AngleBetweenTwoLines(X2, Y2, xp, yp, X1, Y1)
        dAngleSum += Dif
        ' A tolerance of 0.01 radians absorbs rounding. A clockwise ring around the point sums to
        ' about -2π and so gives False.
        a = Math.Abs(dAngleSum - (2 * Math.PI))

        If a < 0.01 Then
            Return True
        Else
            Return False
        End If

    End Function


    Function TwoPointsDistance(ByVal X1 As Double, ByVal Y1 As Double, _
                               ByVal X2 As Double, ByVal Y2 As Double) As Double

        Return Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1))

    End Function

    ''' <summary>
    ''' Law of cosines: returns the angle in radians opposite side a. For example, a = b = c = 1
    ''' gives Acos(0.5) = π/3. Sides that cannot form a triangle push the Acos argument outside
    ''' -1..1, and the result is NaN.
    ''' </summary>
    Function AngleUsingCos(ByVal a As Double, ByVal b As Double, ByVal c As Double) As Double

        ' A zero b or c would divide by zero, so 0 is returned instead.
        If b <> 0.0 And c <> 0.0 Then
            Return Math.Acos((b * b + c * c - a * a) / (2.0 * b * c))
        Else
            Return 0.0
        End If

    End Function

    ''' <summary>
    ''' The picker is late-bound, so any object with MinDate, Format and CustomFormat works. The
    ''' Static fields are shared by every call, so one saved format exists per process, not per
    ''' picker. The return value is always 0.
    ''' </summary>
    Function NullifyDateTimePicker(ByVal dtPicker As Object, ByVal DelKey As System.Windows.Forms.Keys) As System.Object
        Dim dtMin As Date = dtPicker.MinDate
        ' Kept between calls: the Delete key blanks the picker, and the next other key restores it.
        Static strFormat As String
        Static dtFormat As DateTimePickerFormat
        Static blnSaveCustFormat As Boolean = False

        If DelKey = Keys.Delete Then
            ' Saving only on the first Delete keeps a repeated Delete from overwriting the saved
            ' format with the blank one.
            If Not blnSaveCustFormat Then
                dtFormat = dtPicker.Format
                strFormat = dtPicker.CustomFormat
                blnSaveCustFormat = True
            End If

            'Set the display to a space. 
            dtPicker.Format = DateTimePickerFormat.Custom
            dtPicker.CustomFormat = " "

        ElseIf blnSaveCustFormat Then
            dtPicker.Format = dtFormat
            dtPicker.CustomFormat = strFormat
            blnSaveCustFormat = False
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Writes the table as a one-worksheet SpreadsheetML workbook. The first row holds the column
    ''' names, then there is one row per DataRow, with each cell's type chosen by GetXMLSSDataType.
    ''' </summary>
    Public Sub CreateXMLSS(ByVal sOutputFilePath As String, ByVal sSheetName As String, ByVal dtableDatatable As DataTable)

        Dim dtTable As DataTable
        Dim i As Integer
        Dim j As Integer
        Dim iNoColumns As Integer
        Dim iNoRows As Integer
        Dim sColumnName() As String
        Dim sValueType As String = ""

        Dim wsSettings As XmlWriterSettings = New XmlWriterSettings()
        wsSettings.Indent = True
        wsSettings.IndentChars = ControlChars.Tab

        Dim xoWriter As XmlWriter = Nothing

        dtTable = dtableDatatable
        iNoColumns = dtTable.Columns.Count
        iNoRows = dtTable.Rows.Count

        ReDim sColumnName(iNoColumns)

        For i = 0 To iNoColumns - 1
            sColumnName(i) = dtTable.Columns(i).ColumnName
        Next

        'XML file
        Try
            ' If the writer cannot be created, the exception text is shown and the method returns
            ' without writing any file.
            xoWriter = XmlWriter.Create(sOutputFilePath, wsSettings)
        Catch e As Exception
            MsgBox(e.ToString, MsgBoxStyle.Critical)
            Exit Sub
        End Try

        ' True writes standalone="yes" in the XML declaration.
        xoWriter.WriteStartDocument(True)
        xoWriter.WriteStartElement("ss", "Workbook", "urn:schemas-microsoft-com:office:spreadsheet")

        xoWriter.WriteStartElement("ss", "Worksheet", "urn:schemas-microsoft-com:office:spreadsheet")
        xoWriter.WriteAttributeString("Name", "urn:schemas-microsoft-com:office:spreadsheet", sSheetName)

        xoWriter.WriteStartElement("ss", "Table", "urn:schemas-microsoft-com:office:spreadsheet")

        xoWriter.WriteStartElement("ss", "Row", "urn:schemas-microsoft-com:office:spreadsheet")

        ' Header cells are always typed String, whatever the column's data type.
        For i = 0 To iNoColumns - 1

            xoWriter.WriteStartElement("ss", "Cell", "urn:schemas-microsoft-com:office:spreadsheet")

            xoWriter.WriteStartElement("ss", "Data", "urn:schemas-microsoft-com:office:spreadsheet")
            xoWriter.WriteAttributeString("Type", "urn:schemas-microsoft-com:office:spreadsheet", "String")

            xoWriter.WriteValue(sColumnName(i))
            xoWriter.WriteEndElement()

            xoWriter.WriteEndElement()

        Next

        xoWriter.WriteEndElement()

        For j = 0 To iNoRows - 1

            xoWriter.WriteStartElement("ss", "Row", "urn:schemas-microsoft-com:office:spreadsheet")

            For i = 0 To iNoColumns - 1

                xoWriter.WriteStartElement("ss", "Cell", "urn:schemas-microsoft-com:office:spreadsheet")


                xoWriter.WriteStartElement("ss", "Data", "urn:schemas-microsoft-com:office:spreadsheet")

                ' The type is chosen per cell, not per column. A DBNull in any column gives
                ' "String" and an empty cell, so nulls never reach the Number or DateTime
                ' branches.
                sValueType = GetXMLSSDataType(dtTable.Columns(i), dtTable.Rows(j).Item(i))

                xoWriter.WriteAttributeString("Type", "urn:schemas-microsoft-com:office:spreadsheet", sValueType)

                Select Case sValueType
                    Case "Boolean"
                        If dtTable.Rows(j).Item(i) = True Then
                            xoWriter.WriteValue("1")
                        Else
                            xoWriter.WriteValue("0")
                        End If
                    Case "String"
                        If dtTable.Rows(j).Item(i).Equals(DBNull.Value) Then
                            xoWriter.WriteValue("")
                        Else
                            xoWriter.WriteValue(dtTable.Rows(j).Item(i))
                        End If
                    Case "Number"
                        xoWriter.WriteValue(dtTable.Rows(j).Item(i))
                    Case "DateTime"
                        xoWriter.WriteValue(dtTable.Rows(j).Item(i))

                    Case "Error"
                        ' Cells typed Error hold the text #VALUE!, for example a NaN Double or any
                        ' value in an Int64 column.
                        xoWriter.WriteValue("#VALUE!")
                End Select


                xoWriter.WriteEndElement()
                xoWriter.WriteEndElement()
            Next

            xoWriter.WriteEndElement()

        Next

        ' Closes Table, Worksheet and Workbook, in that order; Close below flushes the output to
        ' the file.
        xoWriter.WriteEndElement()

        xoWriter.WriteEndElement()
        xoWriter.WriteEndElement()

        xoWriter.WriteEndDocument()

        xoWriter.Close()


    End Sub
    ''' <summary>
    ''' Maps a column's .NET type to a SpreadsheetML cell type. Types not listed fall to "Error";
    ''' for example, an Int64 column holding 5 gives "Error".
    ''' </summary>
    Public Function GetXMLSSDataType(ByVal dcColumn As DataColumn, ByVal value As Object) As String
        ' Exit if there is no data value
        If value Is Nothing Then
            Return ("Error")
        End If

        ' DBNull is tested before the column type, so it maps to "String" for every column type.
        If value.Equals(DBNull.Value) Then
            Return ("String")
        End If

        Dim DoubleValue As Double

        ' Return the appropriate type
        Select Case dcColumn.DataType.ToString()
            Case "System.Int32"
                Return ("Number")
            Case "System.Decimal"
                Return ("Number")
            Case "System.Double"
                DoubleValue = CType(value, Double)
                ' Infinity and NaN have no SpreadsheetML Number form, so they are reported as
                ' Error.
                If (Double.IsInfinity(DoubleValue) Or Double.IsNaN(DoubleValue)) Then
                    Return ("Error")
                Else
                    Return ("Number")
                End If
            Case "System.String"
                Return ("String")
            Case "System.Boolean"
                Return ("Boolean")
            Case "System.DateTime"
                Return ("DateTime")
            Case "System.DBNull"
                Return ("String")
            Case Else
                Return ("Error")
        End Select

    End Function

    Function IniGet( _
  ByVal sFileName As String, _
  ByVal sSection As String, _
  ByVal sKeyName As String, _
  Optional ByVal sDefault As String = "") _
  As String

        'Purpose : Returns a value for a key in an INI file.
        'Returns: Requested value.

        Dim sRet As String
        Dim lRet As Integer

        'Allocate some space
        sRet = New String(ControlChars.NullChar, 500)

        'Get the ini value
        lRet = GetPrivateProfileString(sSection, sKeyName, sDefault, sRet, Len(sRet), sFileName)

        ' When the key is missing, the API copies sDefault itself and returns its length, so a
        ' non-empty default also arrives through Left. A return of 0 means nothing was copied.
        ' Values longer than 499 characters are cut to fit the 500-character buffer.
        If lRet = 0 Then
            'This condition is used when no value is read
            IniGet = sDefault
        Else
            IniGet = Left(sRet, lRet)
        End If

    End Function

    ''' <summary>
    ''' Passes the section, key and value as strings to the ANSI write API, which adds the section
    ''' or key if absent.
    ''' </summary>
    Public Sub IniWrite( _
      ByVal sFileName As String, _
      ByVal sSection As String, _
      ByVal sKeyName As String, _
      ByVal sValue As String)

        Dim n As Integer
        n = WritePrivateProfileString(sSection, sKeyName, sValue, sFileName)

    End Sub

    ''' <summary>
    ''' Ordinary least squares of y on the first n elements of x. It returns a three-element Double
    ''' array with the intercept at 0, the slope at 1 and 0 at index 2, or the Integer 0 when all x
    ''' are equal. For example, x = {1,2,3} and y = {2,4,6} give means 2 and 4, Sx 2 and Sxy 4, so
    ''' the slope is 2 and the intercept 0.
    ''' </summary>
    Function Linear_Regression(ByVal n As Integer, ByVal x() As Double, ByVal y() As Double)
        ' -----------------------------------------------------------------------
        '                       Calculate Linear Regression
        '               and return its y-intercept and slope
        ' -----------------------------------------------------------------------
        ' Here:
        '   n      -   number of elements inside x# and y# arrays
        '   x#()   -   independent variable
        '   y#()   -   dependent variable
        ' -----------------------------------------------------------------------
        Dim i As Integer
        Dim dSlope As Double, dIntercept As Double

        Dim xavg As Double = 0, yavg As Double = 0, Sx As Double = 0
        Dim Sy As Double = 0, Sxy As Double = 0

        Dim ResultArray(2) As Double
        Dim xbar As Double
        Dim ybar As Double

        ' calculate averages
        For i = 0 To n - 1
            xavg += x(i)
            yavg += y(i)
        Next i
        xavg = xavg / n
        yavg = yavg / n

        ' calculate sums, products, etc.
        For i = 0 To n - 1

            xbar = x(i) - xavg
            ybar = y(i) - yavg

            Sx += xbar * xbar
            Sy += ybar * ybar
            Sxy += xbar * ybar

        Next i

        ' calculate slope and intercept
        If Math.Abs(Sx) = Nothing Then
            MsgBox("pendiente infinita", MsgBoxStyle.Exclamation)
            Return 0
        End If
        dSlope = Sxy / Sx
        dIntercept = yavg - (dSlope * xavg)

        ResultArray(0) = dIntercept
        ResultArray(1) = dSlope


        Return ResultArray

    End Function

    ''' <summary>
    ''' Logistic curve scaled to a percentage. When a + b·x = 0 the result is 50, and large negative
    ''' sums approach 0. Above about 709, Exp overflows to Infinity, and Infinity / Infinity gives
    ''' NaN.
    ''' </summary>
    Function getYadjustedLogistic(ByVal a As Double, ByVal b As Double, ByVal x As Double)

        Dim arg As Double

        arg = Math.Exp((a + b * x))
        Dim yAdjusted As Double

        yAdjusted = (arg / (1 + arg)) * 100

        Return yAdjusted

    End Function

End Module
End Namespace
