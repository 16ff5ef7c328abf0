Imports Newtonsoft.Json.Linq

Public Class ScooterAnalyticsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from the same five sample
    ''' rides, SC1001 to SC1005, and changes made in one test cannot leak into another.
    ''' </summary>
    Private ReadOnly analytics As New o1WAq()
    ''' <summary>
    ''' GetTempFileName creates an empty file. Each export in a test overwrites it, and Dispose
    ''' removes it.
    ''' </summary>
    Private ReadOnly file As String = Path.GetTempFileName()

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(file)
    End Sub

    Private Function AllRides() As List(Of ScooterTrip)
        ' The range from MinValue to MaxValue takes in every ride, in the order the tests index
        ' into.
        Return analytics.j6N4F(DateTime.MinValue, DateTime.MaxValue)
    End Function

    Private Shared Function Ids(rides As IEnumerable(Of ScooterTrip)) As String()
        Return rides.Select(Function(r) r.ScooterID).ToArray()
    End Function

    ' Every sample ride starts 65 to 90 minutes ago, so the last one's hour is a peak hour.
    Private Shared ReadOnly Property LastSampleHour As Integer
        Get
            Return DateTime.Now.AddMinutes(-65).Hour
        End Get
    End Property

    <Fact>
    Public Sub SummaryFiguresDescribeTheSampleRides()
        ' For the samples, the test expects 5 rides and 12.6 km in total. Wg54X(0.5) is expected
        ' to give 6.3, which equals 12.6 times 0.5. Each of the five zones counts twice, and w4ANi
        ' is the hour after the first peak, wrapping 23 to 0.
        Assert.Equal(5, analytics.Jb25E())
        Assert.Equal(12.6, analytics.y2L3C())
        ' TotalMinutes is a floating value, so the average is checked against a narrow range
        ' instead of with Equal.
        Assert.InRange(analytics.c1P9F().TotalMinutes, 19, 19.01)
        Assert.Equal("ZoneA -> ZoneB", analytics.Ln70W())
        Assert.Contains(LastSampleHour, analytics.Ld08K())
        Assert.Equal({"ZoneA", "ZoneB", "ZoneC", "ZoneD", "ZoneE"}, analytics.n5QZe().Keys.OrderBy(Function(k) k))
        Assert.All(analytics.n5QZe().Values, Sub(uses) Assert.Equal(2, uses))
        Assert.Matches("^Last Updated: \d{4}-\d\d-\d\d \d\d:\d\d:\d\d$", analytics.Ji82A())
        Assert.Equal(6.3D, analytics.Wg54X(0.5D))
        Assert.Equal("SC1003", analytics.y2ZCq().ScooterID)
        Assert.Equal("SC1002", analytics.z5X3W().ScooterID)
        Assert.Equal((analytics.Ld08K()(0) + 1) Mod 24, analytics.w4ANi())
    End Sub

    <Fact>
    Public Sub ExportsWriteTheRides()
        ' Four exports in turn to the same file: a text report, a CSV with ';' as separator, XML
        ' and JSON.
        analytics.b2A5R(file)
        Dim report = IO.File.ReadAllText(file)
        Assert.Contains("Total Rides: 5", report)
        Assert.Contains("Most Popular Route: ZoneA -> ZoneB", report)
        Assert.Contains($" - {LastSampleHour}:00", report)
        Assert.Contains(" - ZoneC: 2 uses", report)

        analytics.Dd29E(file, ";"c)
        Dim lines = IO.File.ReadAllLines(file)
        Assert.Equal("ScooterID;StartTime;EndTime;StartLocation;EndLocation;DistanceKM", lines(0))
        ' One header line plus one line per ride gives 6.
        Assert.Equal(6, lines.Length)
        ' By the header, fields 0, 3 and 4 are ScooterID, StartLocation and EndLocation.
        Assert.Equal({"SC1001", "ZoneA", "ZoneB"}, lines(1).Split(";"c).Where(Function(f, i) i = 0 OrElse i = 3 OrElse i = 4))

        analytics.x5ACt(file)
        Dim rides = XDocument.Load(file).Root.Elements("Ride").ToList()
        Assert.Equal(Ids(AllRides()), rides.Select(Function(r) r.Attribute("ScooterID").Value))
        ' Parsing with RoundtripKind must give back exactly the in-memory StartTime, so the XML
        ' has to keep the full timestamp.
        Assert.Equal(AllRides()(0).StartTime, DateTime.Parse(rides(0).Element("StartTime").Value, Nothing, Globalization.DateTimeStyles.RoundtripKind))

        analytics.Cw63R(file)
        Dim snapshot = JObject.Parse(IO.File.ReadAllText(file))
        Assert.Equal(5, CInt(snapshot("RideCount")))
        Assert.Equal(12.6, CDbl(snapshot("TotalDistance")))
        Assert.Equal("ZoneA -> ZoneB", CStr(snapshot("PopularRoute")))
        Assert.Contains(LastSampleHour, snapshot("PeakHours").Select(Function(h) CInt(h)))
        Assert.Equal(2, CInt(snapshot("ActiveZones")("ZoneE")))
        Assert.NotNull(snapshot("GeneratedAt"))
    End Sub

    <Fact>
    Public Sub HourlyChartHoldsEachHoursRidesAndTheirTrend()
        ' r4A8T is expected to give one row for each hour from 0 to 23, empty hours included, with
        ' counts summing to the five rides.
        Dim table = analytics.r4A8T()
        Assert.Equal(Enumerable.Range(0, 24), table.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("Hour"))))
        Assert.Equal(5, table.Rows.Cast(Of DataRow)().Sum(Function(r) CInt(r("UsageCount"))))

        Dim chart As New Chart()
        ' Mz23G is expected to add one chart area and one series with a point for each hour.
        analytics.Mz23G(chart)
        Assert.Single(chart.ChartAreas)
        Dim usage = Assert.Single(chart.Series).Points
        Assert.Equal(24, usage.Count)
        Assert.True(usage(LastSampleHour).YValues(0) > 0)
        Assert.Equal(5, usage.Sum(Function(p) p.YValues(0)))

        ' Nx8z5 is expected to add a red second series, again with 24 points.
        analytics.Nx8z5(chart)
        Assert.Equal(2, chart.Series.Count)
        Dim trend = chart.Series(1)
        Assert.Equal(Color.Red, trend.Color)
        Assert.Equal(24, trend.Points.Count)
        ' Least squares: the residuals sum to zero, also when weighted by the hour.
        Dim residuals = Enumerable.Range(0, 24).Select(Function(i) usage(i).YValues(0) - trend.Points(i).YValues(0)).ToList()
        ' The two zero sums are the normal equations of a straight-line fit, so together they fix
        ' both its intercept and its slope. Each is checked to 9 decimal places.
        Assert.Equal(0, residuals.Sum(), 9)
        Assert.Equal(0, residuals.Select(Function(r, i) r * i).Sum(), 9)
    End Sub

    <Fact>
    Public Sub ChartHelpersLeaveAnythingButAFilledChartAlone()
        ' Mz23G given a non-chart control must not throw, and Nx8z5 on a chart with no series must
        ' add none.
        analytics.Mz23G(New Label())
        Dim empty As New Chart()
        analytics.Nx8z5(empty)
        Assert.Empty(empty.Series)
    End Sub

    <Fact>
    Public Sub DashboardLabelsAndTemplatesShowTheFigures()
        Dim rides As New Label(), hours As New Label(), route As New Label()
        analytics.f1WQt(rides, hours, route)
        Assert.Equal("Total Rides: 5", rides.Text)
        Assert.Equal("Popular Route: ZoneA -> ZoneB", route.Text)
        Assert.Matches("^Peak Hours: \d\d:00(, \d\d:00)*$", hours.Text)
        Assert.Contains($"{LastSampleHour:00}:00", hours.Text)

        Dim report = analytics.Hc28F("{0} rides, top {1}, peak {2}", True)
        ' Substring(12) drops "Peak Hours: ", so placeholder {2} must show the same hour list as
        ' the label. True appends the ride details; the single-placeholder call without it has
        ' none.
        Assert.StartsWith("5 rides, top ZoneA -> ZoneB, peak " & hours.Text.Substring(12) & vbCrLf & "=== Ride Details ===", report)
        Assert.Contains("Ride SC1005: ZoneE ➝ ZoneC", report)
        Assert.DoesNotContain("Ride Details", analytics.Hc28F("{0}"))

        ' ${Name} placeholders take the ride's property values, and an unknown name such as
        ' Nowhere becomes an empty string.
        Assert.Equal("SC1001 from ZoneA to ", analytics.Nw0x4("${ScooterID} from ${StartLocation} to ${Nowhere}", AllRides()(0)))
    End Sub

    <Fact>
    Public Sub FiltersAndSearchesFindTheMatchingRides()
        ' Matching ignores case. Among the samples, only SC1003 matches "zoneb" on its own or with
        ' "zonee", and nothing matches with "ZoneA" as the second argument.
        Assert.Equal({"SC1003"}, Ids(analytics.r1RXp("zoneb")))
        Assert.Equal({"SC1003"}, Ids(analytics.r1RXp("ZoneB", "zonee")))
        Assert.Empty(analytics.r1RXp("ZoneB", "ZoneA"))
        ' A window from 86 minutes ago leaves out only SC1001.
        Assert.Equal({"SC1002", "SC1003", "SC1004", "SC1005"}, Ids(analytics.j6N4F(DateTime.Now.AddMinutes(-86), DateTime.Now)))
        Assert.Equal({"SC1004"}, Ids(analytics.Bq9o5("sc1004")))
        Assert.Equal({"SC1002"}, Ids(analytics.Yz9k4("StartLocation", "ZoneC")))
        ' q2M0L takes a category name in any case. All five rides are "interzone" and none are
        ' "short".
        Assert.Equal({"SC1002"}, Ids(AllRides().Where(analytics.q2M0L("LONG")).Where(Function(r) r.StartLocation = "ZoneC")))
        Assert.Equal(5, AllRides().Where(analytics.q2M0L("interzone")).Count())
        Assert.Empty(AllRides().Where(analytics.q2M0L("short")))
        ' Zone values match in any case, and an empty criteria dictionary lets every ride through.
        Dim criteria As New Dictionary(Of String, Object) From {{"startZone", "zoned"}, {"endZone", "ZONEA"}, {"minDuration", 19}}
        Assert.Equal({"SC1004"}, Ids(AllRides().Where(analytics.Sb40P(criteria))))
        Assert.Equal(5, AllRides().Where(analytics.Sb40P(New Dictionary(Of String, Object))).Count())
        ' With the same zones, Rs2q8(16) keeps SC1003 while Rs2q8(15) leaves nothing.
        Assert.Equal({"SC1003"}, Ids(New o1WAq.r4W8E(AllRides()).k8EWt("ZoneB").Bo05E("ZoneE").Rs2q8(16).e6XJr()))
        Assert.Empty(New o1WAq.r4W8E(AllRides()).k8EWt("ZoneB").Rs2q8(15).e6XJr())
        ' "b" finds ZoneB, so c9G0B matches substrings without regard to case. SC1001 is the only
        ' sample ending in ZoneB.
        Assert.Equal({"SC1001", "SC1003"}, Ids(o1WAq.Nm0g1.c9G0B(AllRides(), "EndLocation", "b")).Concat(Ids(o1WAq.Nm0g1.c9G0B(AllRides(), "ScooterID", "1003"))))
        Assert.Equal(5, o1WAq.Nm0g1.c9G0B(AllRides(), "StartLocation", "zone").Count)
    End Sub

    <Fact>
    Public Sub TheMarkedSearchSkipsUnmarkedAndUnknownProperties()
        ' StartTime and the unknown name "Rider" both give empty results rather than throwing.
        Assert.Empty(o1WAq.Nm0g1.c9G0B(AllRides(), "StartTime", DateTime.Now.Year))
        Assert.Empty(o1WAq.Nm0g1.c9G0B(AllRides(), "Rider", "x"))
    End Sub

    <Fact>
    Public Sub DataChangesAddResetAndAnonymiseRides()
        ' m9J5B adds two rides, one of them SC1007. Mz6d8 adds one with 2 to 10.1 minutes and 0 to
        ' 5 km. s7CDn brings back exactly the five samples, after which Cb4t6 makes
        ' Bq9o5("ANONYMIZED") find all five.
        analytics.m9J5B()
        Assert.Equal(7, analytics.Jb25E())
        Assert.Single(analytics.Bq9o5("SC1007"))
        analytics.Mz6d8()
        Dim simulated = AllRides().Last()
        Assert.Equal(8, analytics.Jb25E())
        Assert.InRange((simulated.EndTime - simulated.StartTime).TotalMinutes, 2, 10.1)
        Assert.InRange(simulated.DistanceKM, 0, 5)
        analytics.s7CDn()
        Assert.Equal({"SC1001", "SC1002", "SC1003", "SC1004", "SC1005"}, Ids(AllRides()))
        analytics.Cb4t6()
        Assert.Equal(5, analytics.Bq9o5("ANONYMIZED").Count)
    End Sub

    <Fact>
    Public Sub AnalysesOfTheSampleRides()
        ' Only two duration buckets appear: two rides in 5-15 min and three in 16-30.
        Dim buckets = analytics.c8M6H()
        Assert.Equal(2, buckets.Count)
        Assert.Equal(2, buckets("5-15 min"))
        Assert.Equal(3, buckets("16-30 min"))
        Assert.Empty(analytics.q4P8D(0))
        Assert.Empty(analytics.Da61J())
        analytics.i8CWs()
        Assert.Equal(5, analytics.f0WFs(2).Sum(Function(g) g.Count))
        Assert.All(analytics.y0YSo(2).Values, Sub(v) Assert.Equal(2.1, v))
        Assert.All(analytics.Me17D(3).Values, Sub(v) Assert.Equal(2.3, v))
        Assert.Equal(3, analytics.Ds6q7().Count)
        Assert.DoesNotContain("ZoneC", analytics.Ds6q7())
        Assert.Equal({"SC1002"}, Ids(analytics.Wb51A(0.5)))
        Assert.Equal(5, analytics.n3N1P().Rows.Count)
        Assert.Equal(5, analytics.Yf2k8().Values.Sum(Function(slot) slot.Values.Sum()))
        Assert.InRange(analytics.b4A9K()("SC1001"), 16.6, 16.7)
        Assert.Equal(Enumerable.Range(0, 7), analytics.z2T8Q().Keys)
        Dim hourClusters = analytics.x6D9L(24)
        Assert.Equal(5, hourClusters.Sum(Function(c) c.Count))
        Assert.All(Enumerable.Range(0, 24), Sub(h) Assert.All(hourClusters(h), Sub(r) Assert.Equal(h, r.StartTime.Hour)))
        ' "Sunny" is capitalised and the rest are not; the expected factors are 6, 3, 4 and 5.
        Assert.Equal({6, 3, 4, 5}, {"Sunny", "rainy", "cloudy", "windy"}.Select(Function(w) analytics.Fn9f0(w)))
        Assert.Equal(5, analytics.g7PSj().Count)
        ' Four bins in 7-minute steps up to 28 minutes: four rides fall in 14-21 and one in 21-28.
        Assert.Equal(New Dictionary(Of String, Integer) From {{"0-7 mins", 0}, {"7-14 mins", 0}, {"14-21 mins", 4}, {"21-28 mins", 1}}, analytics.Gn8x9(4))
        Assert.Empty(analytics.Wq69Z(1))
        Assert.Equal(5, analytics.f3Y6D().Values.Sum(Function(zones) zones.Values.Sum()))
        Assert.Empty(analytics.e4B1T())
        Assert.Empty(analytics.Yb30X(1))
        Assert.Equal(1, analytics.Cx98R()("ZoneD")("ZoneA"))
        Assert.All(analytics.f9B3C(3), Sub(v) Assert.InRange(v, 14, 24))
        ' With 2 groups, all five rides fall in the second.
        Assert.Equal({0, 5}, analytics.o1DYi(2).Select(Function(b) b.Count))
        Assert.Contains("SC1002", Ids(analytics.m8NHw(1.5)))
    End Sub

    <Fact>
    Public Sub RefreshedRidesShowUpInGapsMisuseAndRoutePairs()
        analytics.m9J5B()
        analytics.m9J5B()
        ' After m9J5B is called twice, exactly one gap longer than 20 minutes is expected.
        Dim gap = Assert.Single(analytics.q4P8D(20))
        ' A precision of 0 compares whole minutes.
        Assert.Equal(25, (gap.Item2 - gap.Item1).TotalMinutes, 0)
        Assert.Equal({"Scooter SC1006: Likely misused between ZoneC ➝ ZoneB", "Scooter SC1007: Likely misused between ZoneB ➝ ZoneD"}, analytics.Wq69Z(1))
        Assert.Equal(2, analytics.Yb30X(0.9).Count)
    End Sub

    <Fact>
    Public Sub PicturesDrawTheZonesAndHours()
        ' Counts only pure red pixels across the heat map.
        Dim heat = analytics.w4YLe()
        Dim red = 0
        For x = 0 To heat.Width - 1
            For y = 0 To heat.Height - 1
                If heat.GetPixel(x, y).ToArgb() = Color.Red.ToArgb() Then red += 1
            Next
        Next
        ' Every zone has the same use, so each is a red disc of about 300 pixels, less its label.
        Assert.InRange(red, 5 * 200, 5 * 320)

        Dim strip = analytics.Jn24R()
        Assert.Equal(New Size(600, 200), strip.Size)
        Dim busiest = analytics.Ld08K()(0)
        ' 24 hours at 25 pixels each fill the 600-pixel width, so hour*25+12 is the middle of an
        ' hour's column and y=150 lies inside it. The red channel is expected to be 255 at the
        ' busiest hour and 0 twelve hours later, with green 50 and blue 100 both times.
        Assert.Equal(Color.FromArgb(255, 50, 100), strip.GetPixel(busiest * 25 + 12, 150))
        Assert.Equal(Color.FromArgb(0, 50, 100), strip.GetPixel(((busiest + 12) Mod 24) * 25 + 12, 150))

        Dim box As New PictureBox With {.Size = New Size(300, 300)}
        ' The picture is drawn at the box's 300x300 size. Every non-white pixel must be exactly
        ' one of the five zone colours, so no blended edge pixels may appear.
        analytics.c4SPx(box)
        Dim routes = DirectCast(box.Image, Bitmap)
        Dim zoneColours = {Color.Red, Color.Blue, Color.Green, Color.Yellow, Color.Purple}.Select(Function(c) c.ToArgb()).ToList()
        Dim drawn = 0
        For x = 0 To 299
            For y = 0 To 299
                Dim pixel = routes.GetPixel(x, y).ToArgb()
                If pixel <> Color.White.ToArgb() Then
                    Assert.Contains(pixel, zoneColours)
                    drawn += 1
                End If
            Next
        Next
        Assert.True(drawn > 0)
    End Sub

    <Fact>
    Public Sub SmallHelpersAnswerForTheirInput()
        ' A parseable date-time string is accepted and free text is refused.
        Assert.True(analytics.Se2c3("2024-01-31 08:30"))
        Assert.False(analytics.Se2c3("31st of never"))
        ' The call only has to complete without throwing.
        analytics.Fj6w4("ana", "export")
        ' The expected answer is a fixed sentence with the user id inserted.
        Assert.Equal("User u7 shows frequent usage between 17:00 - 19:00.", analytics.j4J2W("u7"))
        ' Several of these names hash to a negative number.
        Assert.All(Enumerable.Range(0, 20), Sub(i) Assert.Matches("^User likely belongs to Cluster [0-4]$", analytics.a5GSc("u" & i)))
    End Sub
End Class
