''' <summary>
''' Process-wide settings: the INI and report paths are built under the LOCALAPPDATA folder, the
''' database date format is fixed, the display date format comes from the current UI culture, and
''' report resource folders are held as relative names.
''' </summary>
Module mdlGlobals

    Public sPathName As String = (System.Environment.GetEnvironmentVariable("LOCALAPPDATA")) & "\IRMA\Configuration.ini"

    Public sReportRoute As String = (System.Environment.GetEnvironmentVariable("LOCALAPPDATA")) & "\IRMA\Reports\"

    Public Const databaseDateTimeFormat As String = "yyyy-MM-dd"

    Public systemDateTimeFormat As String = System.Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern.ToString()

    Public Const sourcefilepath As String = "report_jrxml\"
    Public Const xmldatasetfilepath As String = "xml_datasources\"
    Public Const picturefilepath As String = "report_resources\"

    Public bconection As Boolean         'Nueva variable global para control de la conexion remota.
End Module
