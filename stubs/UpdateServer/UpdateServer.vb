' Stand-in for the maker's server, http://updates.example/, reached through the setting
' http_proxy=http://127.0.0.1:PORT. Usage: mono UpdateServer.exe PORT FOLDER
'   /xFiles/SalatReminder-SMS/NAME   the file NAME of FOLDER (LatestVersion, SalatReminder-SMS.CAB)
'   /PrayerTimes/place?...           the link of the place's timetable, or 0 for an unknown place:
'                                    a US zip from weather-util-data's zctas, or a city of
'                                    tzdata's zone1970.tab (country names from iso3166.tab)
'   /PrayerTimes/year?...            the year's daily times ("[dd-MM-yyyy]" and Fajr, sunrise,
'                                    Dhuhr, Asr, Maghrib, Isha) computed by itools' ipraytime
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

Module UpdateServer
    Private Const ZoneTable As String = "/usr/share/zoneinfo/zone1970.tab"
    Private ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    Sub Main(ByVal args() As String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("listening on " & args(0))
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context, args(1))
            Catch ex As Exception
                Console.Error.WriteLine(ex)
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        Loop
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext, ByVal folder As String)
        Dim url As Uri = context.Request.Url
        Dim query As NameValueCollection = context.Request.QueryString
        Dim body As String
        Console.WriteLine(url)
        If url.AbsolutePath.StartsWith("/xFiles/SalatReminder-SMS/") Then
            Dim file As String = Path.Combine(folder, Path.GetFileName(url.AbsolutePath))
            If Not IO.File.Exists(file) Then context.Response.StatusCode = 404 : Return
            Dim data() As Byte = IO.File.ReadAllBytes(file)
            context.Response.ContentLength64 = data.Length
            context.Response.OutputStream.Write(data, 0, data.Length)
            Return
        ElseIf url.AbsolutePath = "/PrayerTimes/place" Then
            Dim place As String = FindPlace(query("zip"), query("city"), query("country"))
            body = If(place Is Nothing, "0", "http://updates.example/PrayerTimes/year?" & place & "&" & url.Query.Substring(1))
        ElseIf url.AbsolutePath = "/PrayerTimes/year" Then
            body = YearTimes(query)
        Else
            context.Response.StatusCode = 404 : Return
        End If
        Dim text() As Byte = System.Text.Encoding.UTF8.GetBytes(body)
        context.Response.ContentLength64 = text.Length
        context.Response.OutputStream.Write(text, 0, text.Length)
    End Sub

    ' "lat=..&lon=..&tz=.." of a US zip, or of a city of the named country; Nothing when unknown.
    Private Function FindPlace(ByVal zip As String, ByVal city As String, ByVal country As String) As String
        Dim zones = From line In File.ReadLines(ZoneTable) Where Not line.StartsWith("#")
                    Let f = line.Split(CChar(vbTab)) Select Countries = f(0).Split(","c), Position = Coordinates(f(1)), Zone = f(2)
        If Len(zip) >= 5 Then
            Dim lines() As String = ReadGzip("/usr/share/weather-util/zctas.gz")
            Dim at As Integer = Array.IndexOf(lines, "[" & zip & "]")
            If at < 0 Then Return Nothing
            Dim centroid As Match = Regex.Match(lines(at + 1), "\(([-\d.]+), ([-\d.]+)\)")
            Dim lat As Double = Double.Parse(centroid.Groups(1).Value, Invariant) * 180 / Math.PI
            Dim lon As Double = Double.Parse(centroid.Groups(2).Value, Invariant) * 180 / Math.PI
            Dim nearest = zones.Where(Function(z) z.Countries.Contains("US")).
                OrderBy(Function(z) (z.Position(0) - lat) ^ 2 + (z.Position(1) - lon) ^ 2).First()
            Return Place(lat, lon, nearest.Zone)
        End If
        Dim codes = From line In File.ReadLines("/usr/share/zoneinfo/iso3166.tab") Where Not line.StartsWith("#")
                    Let f = line.Split(CChar(vbTab)) Where Letters(f(1)) = Letters(country) Select f(0)
        Dim found = zones.FirstOrDefault(Function(z) z.Countries.Intersect(codes).Any() AndAlso
            Letters(z.Zone.Substring(z.Zone.LastIndexOf("/"c) + 1)) = Letters(city))
        Return If(found Is Nothing, Nothing, Place(found.Position(0), found.Position(1), found.Zone))
    End Function

    Private Function Place(ByVal lat As Double, ByVal lon As Double, ByVal zone As String) As String
        Return String.Format(Invariant, "lat={0:0.####}&lon={1:0.####}&tz={2}", lat, lon, zone)
    End Function

    Private Function Letters(ByVal name As String) As String
        Return Regex.Replace(UCase(name), "[^A-Z]", "")
    End Function

    ' zone1970.tab's +DDMM[SS]+DDDMM[SS] as degrees.
    Private Function Coordinates(ByVal text As String) As Double()
        Return Regex.Matches(text, "([+-])(\d+)").Cast(Of Match)().Select(Function(m)
            Dim digits As String = m.Groups(2).Value
            Dim degreeDigits As Integer = If(digits.Length Mod 2 = 0, 2, 3)
            Dim value As Double = CInt(digits.Substring(0, degreeDigits)) + CInt(digits.Substring(degreeDigits, 2)) / 60
            If digits.Length > degreeDigits + 2 Then value += CInt(digits.Substring(degreeDigits + 2)) / 3600
            Return If(m.Groups(1).Value = "-", -value, value)
        End Function).ToArray()
    End Function

    Private Function ReadGzip(ByVal file As String) As String()
        Using reader As New StreamReader(New Compression.GZipStream(IO.File.OpenRead(file), Compression.CompressionMode.Decompress))
            Return reader.ReadToEnd().Split(CChar(vbLf))
        End Using
    End Function

    ' Methods 1 to 5 are ipraytime's 1, 2, 4, 5 and 6; 6 takes custom Fajr and Isha angles and 7 a
    ' custom Fajr angle with an Isha delay. Juristic 2 is Hanafi's Asr, any other Shafi'i's.
    Private Function YearTimes(ByVal query As NameValueCollection) As String
        Dim zone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(query("tz"))
        Dim method As Integer = CInt(query("method"))
        Dim settings As New List(Of String) From {
            "Latitude: " & query("lat"), "Longitude: " & query("lon"),
            "UTC: " & zone.BaseUtcOffset.TotalHours.ToString(Invariant), "DST: 0",
            "AngleMethod: " & If(method >= 1 And method <= 5, {1, 2, 4, 5, 6}(method - 1), 5),
            "Mathhab: " & If(query("juristic") = "2", 2, 1),
            "OffsetList: 0 0 " & Val(query("dhuhrInterval")) & " 0 " & Val(query("maghribInterval")) & " 0"}
        If method >= 6 And query("fajrTwilight") <> "" Then settings.Add("FajrAngle: " & query("fajrTwilight"))
        If method = 6 And query("ishaTwilight") <> "" Then settings.Add("IshaAngle: " & query("ishaTwilight"))
        If method = 7 And Val(query("ishaInterval")) > 0 Then settings.Add("IshaAngle: 0") : settings.Add("IshaInterval: " & query("ishaInterval"))
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllLines(file, settings)
        Dim start As New ProcessStartInfo("ipraytime", "--file " & file & " --year " & query("year")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim output As String = Process.Start(start).StandardOutput.ReadToEnd()
        IO.File.Delete(file)
        Dim rows As New Text.StringBuilder
        For Each row As Match In Regex.Matches(output, "\[(\d\d-\d\d-\d{4})\]((?:\s+\d+:\d\d){6})")
            Dim day As Date = Date.ParseExact(row.Groups(1).Value, "dd-MM-yyyy", Invariant)
            Dim shift As Integer = If(query("daylight") = "1" AndAlso zone.IsDaylightSavingTime(day.AddHours(12)), 60, 0)
            Dim times = row.Groups(2).Value.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(t)
                Dim minutes As Double = TimeSpan.Parse(t).TotalMinutes + shift
                Return String.Format("{0}:{1:00}", Int(minutes / 60), minutes Mod 60)
            End Function)
            rows.AppendLine("[" & row.Groups(1).Value & "] " & String.Join(" ", times))
        Next
        Return rows.ToString()
    End Function
End Module
