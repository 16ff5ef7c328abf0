' Keeps an in-memory list of scooter trips, seeded with five sample trips when the object is
' built, and derives counts, rankings, reports, files and drawings from that list. The route,
' peak-hour and zone counters reuse three dictionary fields that are cleared and refilled on each
' call, so they only reflect the latest call. The text, JSON, CSV and label writers call those
' same counting methods rather than computing figures of their own. Trips are added by m9J5B and
' Mz6d8, and s7CDn resets the list to fresh sample data. Nested classes provide a chainable filter
' over a copied list and a reflection search limited to properties marked with an attribute.
Imports System.Linq.Expressions
Imports System.Text

Namespace Rp43
Public Class o1WAq
    ''' <summary>
    ''' The single trip store. LoadSampleData creates it, s7CDn replaces it, m9J5B and Mz6d8 append
    ''' to it, and most query methods read it directly.
    ''' </summary>
    Private scooterData As List(Of ScooterTrip)
    ''' <summary>
    ''' Scratch counts keyed by "Start -&gt; End", rebuilt from scratch by Ln70W on every call.
    ''' </summary>
    Private routes As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Ride counts keyed by start hour (0-23), rebuilt from scratch by Ld08K on every call.
    ''' </summary>
    Private peakHours As Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Per-zone counts rebuilt by n5QZe, where a trip's start zone and end zone each add one.
    ''' </summary>
    Private activeZones As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Hourly table reused by r4A8T. Its columns are added once in the constructor, and Clear drops
    ''' rows but keeps that schema.
    ''' </summary>
    Private chartData As New DataTable("ChartData")
    ''' <summary>
    ''' Changed only by m9J5B. Ji82A and Cw63R report it, so trips added by Mz6d8 do not move it.
    ''' </summary>
    Private lastRefreshTime As DateTime = DateTime.Now

    ''' <summary>
    ''' Order matters here: the trip list and dictionaries must exist before any query runs, and the
    ''' columns must exist before r4A8T adds rows.
    ''' </summary>
    Public Sub New()
        LoadSampleData()
        SetupChartColumns()
    End Sub

    ''' <summary>
    ''' Start and end times are offsets from the current clock. Durations are therefore always 15,
    ''' 25, 15, 20 and 20 minutes, while the start hours depend on when the object is built.
    ''' </summary>
    Private Sub LoadSampleData()
        scooterData = New List(Of ScooterTrip) From {
            New ScooterTrip With {.ScooterID = "SC1001", .StartTime = Now.AddMinutes(-90), .EndTime = Now.AddMinutes(-75), .StartLocation = "ZoneA", .EndLocation = "ZoneB", .DistanceKM = 2.3},
            New ScooterTrip With {.ScooterID = "SC1002", .StartTime = Now.AddMinutes(-85), .EndTime = Now.AddMinutes(-60), .StartLocation = "ZoneC", .EndLocation = "ZoneD", .DistanceKM = 1.8},
            New ScooterTrip With {.ScooterID = "SC1003", .StartTime = Now.AddMinutes(-80), .EndTime = Now.AddMinutes(-65), .StartLocation = "ZoneB", .EndLocation = "ZoneE", .DistanceKM = 3.1},
            New ScooterTrip With {.ScooterID = "SC1004", .StartTime = Now.AddMinutes(-70), .EndTime = Now.AddMinutes(-50), .StartLocation = "ZoneD", .EndLocation = "ZoneA", .DistanceKM = 2.5},
            New ScooterTrip With {.ScooterID = "SC1005", .StartTime = Now.AddMinutes(-65), .EndTime = Now.AddMinutes(-45), .StartLocation = "ZoneE", .EndLocation = "ZoneC", .DistanceKM = 2.9}
        }

        ' Creates new dictionary instances, so when s7CDn calls this it replaces the ones it has
        ' just cleared.
        routes = New Dictionary(Of String, Integer)
        peakHours = New Dictionary(Of Integer, Integer)
        activeZones = New Dictionary(Of String, Integer)
    End Sub

    Private Sub SetupChartColumns()

        ' The column order Hour, UsageCount, AvgDistance must match the positional Rows.Add call
        ' in r4A8T.
        chartData.Columns.Add("Hour", GetType(Integer))
        chartData.Columns.Add("UsageCount", GetType(Integer))
        chartData.Columns.Add("AvgDistance", GetType(Double))
    End Sub


    Public Function Jb25E() As Integer
        Return scooterData.Count
    End Function

    Public Function y2L3C() As Double
        ' Sums first and rounds once to two decimals. For the sample data, 2.3+1.8+3.1+2.5+2.9
        ' gives 12.6 km.
        Return Math.Round(scooterData.Sum(Function(r) r.DistanceKM), 2)
    End Function

    Public Function c1P9F() As TimeSpan
        ' With no trips the Sum is 0, and the count check below then avoids dividing by zero. For
        ' the sample data, (15+25+15+20+20)/5 gives 19 minutes.
        Dim totalSeconds = scooterData.Sum(Function(r) (r.EndTime - r.StartTime).TotalSeconds)
        If scooterData.Count = 0 Then Return TimeSpan.Zero
        Return TimeSpan.FromSeconds(totalSeconds / scooterData.Count)
    End Function

    ''' <summary>
    ''' Returns the route key with the highest count. Among equal counts, the pick follows the
    ''' dictionary's enumeration order, because OrderByDescending is stable. Each sample route
    ''' occurs once, so they all tie at 1.
    ''' </summary>
    Public Function Ln70W() As String
        routes.Clear()
        For Each ride In scooterData
            ' The returned text is this key, so changing the format also changes what reports and
            ' labels show.
            Dim key = String.Format("{0} -> {1}", ride.StartLocation, ride.EndLocation)
            If routes.ContainsKey(key) Then
                routes(key) += 1
            Else
                routes(key) = 1
            End If
        Next
        If routes.Count = 0 Then Return "No Routes Recorded"
        Return routes.OrderByDescending(Function(kvp) kvp.Value).First().Key
    End Function

    ''' <summary>
    ''' Returns at most three hours, fewer when trips cover fewer distinct start hours, and an empty
    ''' list when there are no trips. Equal counts keep the dictionary's enumeration order.
    ''' </summary>
    Public Function Ld08K() As List(Of Integer)
        peakHours.Clear()
        For Each ride In scooterData
            Dim hour = ride.StartTime.Hour
            If peakHours.ContainsKey(hour) Then
                peakHours(hour) += 1
            Else
                peakHours(hour) = 1
            End If
        Next
        Return peakHours.OrderByDescending(Function(kvp) kvp.Value).Take(3).Select(Function(kvp) kvp.Key).ToList()
    End Function

    ''' <summary>
    ''' Every trip counts twice, once for its start zone and once for its end zone, so the counts
    ''' add up to twice the trip count. In the sample each zone starts one trip and ends one, giving
    ''' 2 each.
    ''' </summary>
    Public Function n5QZe() As Dictionary(Of String, Integer)
        activeZones.Clear()
        For Each ride In scooterData
            IncrementCount(activeZones, ride.StartLocation)
            IncrementCount(activeZones, ride.EndLocation)
        Next
        ' Returns a new dictionary filled from the count-sorted sequence, so callers never hold
        ' the activeZones field itself.
        Return activeZones.OrderByDescending(Function(kvp) kvp.Value).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
    End Function

    Private Sub IncrementCount(counts As Dictionary(Of String, Integer), key As String)
        If counts.ContainsKey(key) Then
            counts(key) += 1
        Else
            counts(key) = 1
        End If
    End Sub

    ''' <summary>
    ''' Always produces 24 rows, hours 0 to 23, with zero for hours that have no rides. The returned
    ''' table is the field itself, so a later call clears the rows under anyone still holding it.
    ''' </summary>
    Public Function r4A8T() As DataTable

        chartData.Clear()

        ' ToDictionary cannot meet a duplicate key here, because GroupBy already yields each hour
        ' once.
        Dim hourlyUsage = scooterData.
        GroupBy(Function(r) r.StartTime.Hour).
        ToDictionary(Function(g) g.Key, Function(g) g.Count())

        For hour As Integer = 0 To 23
            Dim usageCount = If(hourlyUsage.ContainsKey(hour), hourlyUsage(hour), 0)
            ' GetAverageDistance rescans the whole trip list for each hour, so one call makes 24
            ' passes.
            Dim avgDistance = GetAverageDistance(hour)
            chartData.Rows.Add(hour, usageCount, avgDistance)
        Next

        Return chartData
    End Function

    ''' <summary>
    ''' Returns 0 for an hour with no rides. Otherwise it returns the mean rounded to two decimals;
    ''' for example, rides of 2.3 and 3.1 km in the same hour give 2.7.
    ''' </summary>
    Private Function GetAverageDistance(hour As Integer) As Double
        Dim ridesInHour = scooterData.Where(Function(r) r.StartTime.Hour = hour).ToList()
        If ridesInHour.Count = 0 Then Return 0.0
        Return Math.Round(ridesInHour.Average(Function(r) r.DistanceKM), 2)
    End Function

    ''' <summary>
    ''' Start zones are compared case-insensitively. A null or empty endZone means any end zone
    ''' matches.
    ''' </summary>
    Public Function r1RXp(
    startZone As String,
    Optional endZone As String = Nothing) As List(Of ScooterTrip)

        Dim results = scooterData.Where(
        Function(r) r.StartLocation.Equals(startZone, StringComparison.OrdinalIgnoreCase)).ToList()

        If Not String.IsNullOrEmpty(endZone) Then
            results = results.Where(
            Function(r) r.EndLocation.Equals(endZone, StringComparison.OrdinalIgnoreCase)).ToList()
        End If

        Return results
    End Function
    ''' <summary>
    ''' Keeps only trips lying wholly inside the window: the start is at or after fromTime and the
    ''' end is at or before toTime. A trip crossing either edge is left out.
    ''' </summary>
    Public Function j6N4F(fromTime As DateTime,
    toTime As DateTime) As List(Of ScooterTrip)

        Return scooterData.Where(
        Function(r) r.StartTime >= fromTime AndAlso
                    r.EndTime <= toTime).ToList()
    End Function

    ''' <summary>
    ''' The StreamWriter overwrites any existing file. The report also refreshes the shared route,
    ''' hour and zone dictionaries through the methods it calls.
    ''' </summary>
    Public Sub b2A5R(filePath As String)
        Using writer As New System.IO.StreamWriter(filePath)
            writer.WriteLine("Scooter Usage Report - Generated on " & DateTime.Now.ToString())
            writer.WriteLine(New String("-"c, 60))

            writer.WriteLine(String.Format("Total Rides: {0}", Jb25E()))
            writer.WriteLine(String.Format("Total Distance Traveled: {0} km", y2L3C()))
            ' The "g" TimeSpan format prints 19 minutes as "0:19:00".
            writer.WriteLine(String.Format("Average Ride Duration: {0}", c1P9F().ToString("g")))

            writer.WriteLine(vbCrLf & "Most Popular Route: " & Ln70W())
            writer.WriteLine(vbCrLf & "Top 3 Peak Hours:")

            For Each hour As Integer In Ld08K()
                ' Hours are not zero-padded here, whereas f1WQt and Hc28F print 9 as "09:00".
                writer.WriteLine(String.Format(" - {0}:00", hour))
            Next

            writer.WriteLine(vbCrLf & "Active Zones:")
            For Each kvp In n5QZe()
                writer.WriteLine(String.Format(" - {0}: {1} uses", kvp.Key, kvp.Value))
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Each call appends the same two fixed trips again, so repeated calls duplicate SC1006 and
    ''' SC1007. It also stamps lastRefreshTime.
    ''' </summary>
    Public Sub m9J5B()
        Dim refreshed As New List(Of ScooterTrip) From {
        New ScooterTrip With {.ScooterID = "SC1006", .StartTime = Now.AddMinutes(-20), .EndTime = Now.AddMinutes(-10), .StartLocation = "ZoneB", .EndLocation = "ZoneC", .DistanceKM = 1.5},
        New ScooterTrip With {.ScooterID = "SC1007", .StartTime = Now.AddMinutes(-15), .EndTime = Now.AddMinutes(-5), .StartLocation = "ZoneD", .EndLocation = "ZoneB", .DistanceKM = 2.2}
    }

        scooterData.AddRange(refreshed)
        lastRefreshTime = DateTime.Now
    End Sub

    Public Sub f1WQt(
    ridesLabel As Label,
    peakHoursLabel As Label,
    routeLabel As Label)

        ridesLabel.Text = String.Format("Total Rides: {0}", Jb25E())
        routeLabel.Text = String.Format("Popular Route: {0}", Ln70W())
        ' The "00" format pads single-digit hours, so 9 becomes "09:00".
        Dim peakHoursText = String.Join(", ", Ld08K().Select(Function(h) $"{h:00}:00"))
        peakHoursLabel.Text = String.Format("Peak Hours: {0}", peakHoursText)
    End Sub

    ''' <summary>
    ''' Returns quietly if the argument is not a Chart. Otherwise it replaces every series and area
    ''' with one of each and plots 24 points of hour against ride count. Nx8z5 reads the first
    ''' series built here, so this must run first.
    ''' </summary>
    Public Sub Mz23G(chartControl As Object)
        Dim chart = TryCast(chartControl, Chart)
        If chart Is Nothing Then Exit Sub

        chart.Series.Clear()
        chart.ChartAreas.Clear()

        Dim area = New ChartArea()
        chart.ChartAreas.Add(area)

        Dim series = New Series()
        chart.Series.Add(series)

        For Each row As DataRow In r4A8T().Rows
            series.Points.AddXY(row("Hour"), row("UsageCount"))
        Next
    End Sub
    Public Function Ji82A() As String
        ' Uses a fixed 24-hour pattern, so the output does not depend on culture.
        Return String.Format("Last Updated: {0}", lastRefreshTime.ToString("yyyy-MM-dd HH:mm:ss"))
    End Function
    ''' <summary>
    ''' The clear calls are followed by LoadSampleData, which swaps in a new list and new
    ''' dictionaries with fresh times. It leaves lastRefreshTime and the chart table's columns as
    ''' they were.
    ''' </summary>
    Public Sub s7CDn()
        scooterData.Clear()
        routes.Clear()
        peakHours.Clear()
        activeZones.Clear()
        chartData.Clear()
        LoadSampleData()
    End Sub
    ''' <summary>
    ''' Reports only whether the text parses as a date under the current culture. The parsed value
    ''' is discarded.
    ''' </summary>
    Public Function Se2c3(input As String) As Boolean
        Dim parsed As DateTime
        Return DateTime.TryParse(input, parsed)
    End Function
    Public Sub Fj6w4(userName As String,
    action As String)

        Dim message = String.Format("[{0}] User '{1}' performed action: '{2}'",
        DateTime.Now, userName, action)

        ' Debug.WriteLine is compiled only into builds that define DEBUG.
        Debug.WriteLine(message)
    End Sub
    ''' <summary>
    ''' IDs are matched case-insensitively. The result is an empty list when nothing matches.
    ''' </summary>
    Public Function Bq9o5(scooterId As String) As List(Of ScooterTrip)
        Return scooterData.Where(Function(r) r.ScooterID.Equals(scooterId, StringComparison.OrdinalIgnoreCase)).ToList()
    End Function

    Public Function y2ZCq() As ScooterTrip
        If scooterData.Count = 0 Then Return Nothing
        ' Among trips of equal distance, the one earliest in the list wins, because the sort is
        ' stable.
        Return scooterData.OrderByDescending(Function(r) r.DistanceKM).First()
    End Function

    Public Function z5X3W() As ScooterTrip
        If scooterData.Count = 0 Then Return Nothing
        ' Same rule as y2ZCq, but ascending, so it returns the first shortest trip.
        Return scooterData.OrderBy(Function(r) r.DistanceKM).First()
    End Function

    Public Function Wg54X(ratePerKm As Decimal) As Decimal
        ' Works from the two-decimal total. For example, 12.6 km at a rate of 0.5 gives 6.30.
        Return CDec(y2L3C()) * ratePerKm
    End Function

    ''' <summary>
    ''' Start minutes come from Next(-10, -1), whose upper bound is exclusive, so a trip starts 2 to
    ''' 10 minutes before now. The ID number falls in 1000-9998, and the distance lies in [0, 5).
    ''' Start and end zones are drawn independently, so they can be the same. lastRefreshTime is not
    ''' touched.
    ''' </summary>
    Public Sub Mz6d8()
        Dim rnd As New Random()
        Dim zones = {"ZoneA", "ZoneB", "ZoneC", "ZoneD", "ZoneE"}

        Dim generatedRide As New ScooterTrip With {
        .ScooterID = $"SC{rnd.Next(1000, 9999)}",
        .StartTime = DateTime.Now.AddMinutes(rnd.Next(-10, -1)),
        .EndTime = DateTime.Now,
        .StartLocation = zones(rnd.Next(0, zones.Length)),
        .EndLocation = zones(rnd.Next(0, zones.Length)),
        .DistanceKM = rnd.NextDouble() * 5
    }

        scooterData.Add(generatedRide)
    End Sub

    Public Function w4ANi() As Integer
        Dim peakHoursList = Ld08K()
        If peakHoursList.Count < 1 Then Return -1
        ' Gives the hour after the busiest one, wrapping so that 23 yields 0. It returns -1 when
        ' there are no trips.
        Return (peakHoursList.First() + 1) Mod 24
    End Function

    Public Function j4J2W(userId As String) As String
        ' Returns a fixed sentence with the id inserted. No trip data is consulted.
        Return $"User {userId} shows frequent usage between 17:00 - 19:00."
    End Function
    ''' <summary>
    ''' Assigns one fixed ID to every trip, so methods grouping by ScooterID (Bq9o5, b4A9K, Wq69Z)
    ''' see the trips under that single ID afterwards.
    ''' </summary>
    Public Sub Cb4t6()
        For Each ride In scooterData
            ride.ScooterID = "ANONYMIZED"
        Next
    End Sub
    Public Function Da61J() As List(Of String)
        Dim suspicious = New List(Of String)

        For Each ride In scooterData
            ' The test is strictly greater than 10 km. Sample trips and those from Mz6d8 stay
            ' under 5 km.
            If ride.DistanceKM > 10 Then
                suspicious.Add($"Suspicious long ride: {ride.ScooterID}, {ride.DistanceKM} km")
            End If
        Next

        Return suspicious
    End Function
    Public Sub i8CWs()

        ' The anonymous type uses Key fields, so groups compare by hour and weekday together, and
        ' each distinct pair becomes one dictionary entry.
        Dim grouped = scooterData _
        .GroupBy(Function(r) New With {
             Key .Hour = r.StartTime.Hour,
             Key .DayOfWeek = r.StartTime.DayOfWeek}) _
        .ToDictionary(Function(g) g.Key, Function(g) g.Count())

        For Each item In grouped
            Debug.WriteLine($"Day: {item.Key.DayOfWeek}, Hour: {item.Key.Hour} - Rides: {item.Value}")
        Next

    End Sub
    ''' <summary>
    ''' Fits a least-squares line to the first series' Y values, using each point's index 0..n-1 as
    ''' x rather than its X value. It exits when there is no chart, no series, or fewer than two
    ''' points. With two or more points the denominator is positive; for 24 points it is
    ''' 24*4324-276^2 = 27600.
    ''' </summary>
    Public Sub Nx8z5(chartControl As Object)

        Dim chart = TryCast(chartControl, Chart)
        If chart Is Nothing OrElse chart.Series.Count = 0 Then Exit Sub

        Dim trendSeries As New Series()
        trendSeries.BorderWidth = 2
        trendSeries.Color = Color.Red


        Dim points = chart.Series(0).Points
        If points.Count < 2 Then Exit Sub


        ' The Select overload that takes an index supplies x as the point's position.
        Dim sumX = points.Select(Function(p, idx) idx).Sum()
        Dim sumY = points.Sum(Function(p) p.YValues(0))
        Dim sumXY = points.Select(Function(p, idx) idx * p.YValues(0)).Sum()
        Dim sumX2 = points.Select(Function(p, idx) idx * idx).Sum()
        Dim n = points.Count

        ' Example with Y values 1 and 3: n=2, sumX=1, sumY=4, sumXY=3, sumX2=1. That gives slope
        ' (6-4)/(2-1)=2 and intercept (4-2)/2=1, and the line passes through both points.
        Dim slope = ((n * sumXY) - (sumX * sumY)) / ((n * sumX2) - Math.Pow(sumX, 2))
        Dim intercept = (sumY - slope * sumX) / n


        ' The trend reuses index x, so it lines up with the source points only when their X values
        ' are also 0..n-1, as with the hourly points from Mz23G.
        For i = 0 To points.Count - 1
            trendSeries.Points.AddXY(i, slope * i + intercept)
        Next


        ' Adds a new series on every call, so calling this twice draws two trend lines.
        chart.Series.Add(trendSeries)
    End Sub

    Public Function c8M6H() As Dictionary(Of String, Integer)
        Dim durationBuckets = New Dictionary(Of String, Integer)()

        For Each ride In scooterData
            ' Minutes are rounded to whole numbers first, so every duration falls into exactly one
            ' case. For example, 15.6 rounds to 16 and lands in "16-30 min". Math.Round rounds
            ' halves to even, so 4.5 becomes 4 and lands in "<5 min". The sample data gives "16-30
            ' min":3 and "5-15 min":2.
            Dim duration = Math.Round((ride.EndTime - ride.StartTime).TotalMinutes)
            Dim bucket As String = ""
            Select Case duration
                Case Is < 5
                    bucket = "<5 min"
                Case 5 To 15
                    bucket = "5-15 min"
                Case 16 To 30
                    bucket = "16-30 min"
                Case Else
                    bucket = ">30 min"
            End Select

            If durationBuckets.ContainsKey(bucket) Then
                durationBuckets(bucket) += 1
            Else
                durationBuckets(bucket) = 1
            End If
        Next

        ' Buckets with no trips are absent rather than present with zero.
        Return durationBuckets.OrderByDescending(Function(kvp) kvp.Value).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
    End Function

    ''' <summary>
    ''' Json.NET serializes the anonymous object under the property names written here, and
    ''' WriteAllText overwrites the file. GeneratedAt is the last m9J5B refresh, not the time of
    ''' writing.
    ''' </summary>
    Public Sub Cw63R(filePath As String)
        Dim snapshot = New With {
        .RideCount = Jb25E(),
        .TotalDistance = y2L3C(),
        .PopularRoute = Ln70W(),
        .PeakHours = Ld08K(),
        .ActiveZones = n5QZe(),
        .GeneratedAt = lastRefreshTime
    }
        Dim serialized = Newtonsoft.Json.JsonConvert.SerializeObject(snapshot)
        System.IO.File.WriteAllText(filePath, serialized)
    End Sub

    ''' <summary>
    ''' Each zone goes to one group picked uniformly at random from 0 to groupCount-1. Groups can
    ''' end up empty or uneven, and a new Random is seeded on each call.
    ''' </summary>
    Public Function f0WFs(groupCount As Integer) As List(Of List(Of String))
        Dim zones As List(Of String) = n5QZe().Keys.ToList()
        Dim groups = New List(Of List(Of String))()
        Dim rnd = New Random()

        For i = 0 To groupCount - 1
            groups.Add(New List(Of String)())
        Next

        For Each zone In zones
            Dim targetGroup As Integer = rnd.Next(0, groupCount)
            groups(targetGroup).Add(zone)
        Next

        Return groups
    End Function
    Public Function Yz9k4(
    propertyName As String,
    propertyValue As Object) As List(Of ScooterTrip)

        Dim param = Expression.Parameter(GetType(ScooterTrip), "r")
        Dim propertyExpression = Expression.Property(param, propertyName)
        ' propertyName must name a public property of ScooterTrip, or Expression.Property throws.
        ' ChangeType turns the value into that property's type using the current culture, for
        ' example the string "2.3" into Double.
        Dim value = Convert.ChangeType(propertyValue, propertyExpression.Type)
        Dim constant = Expression.Constant(value, propertyExpression.Type)

        ' Expression.Equal uses the property type's own equality. For Double this is exact
        ' equality, and for String it is ordinal and case-sensitive.
        Dim comparison = Expression.Equal(propertyExpression, constant)
        ' The predicate is built and compiled again on every call.
        Dim lambda = Expression.Lambda(Of Func(Of ScooterTrip, Boolean))(comparison, param).Compile()

        Return scooterData.Where(lambda).ToList()
    End Function

    ''' <summary>
    ''' Compounds each zone's current count with a rate chosen by that count: above 50 it grows 15%
    ''' per period, above 20 it grows 8%, otherwise 3%. For example, a count of 2 over 3 periods
    ''' gives 2*1.03^3 = 2.185, shown as 2.2. Rounding happens only when the result is built.
    ''' </summary>
    Public Function y0YSo(periods As Integer) As Dictionary(Of String, Double)
        Dim zoneUsage = n5QZe()
        Dim futurePrediction = New Dictionary(Of String, Double)

        For Each zone In zoneUsage.Keys
            Dim current = zoneUsage(zone)
            Dim growthFactor = If(current > 50, 0.15, If(current > 20, 0.08, 0.03))
            Dim projected = current * Math.Pow(1 + growthFactor, periods)
            futurePrediction(zone) = projected
        Next

        Return futurePrediction.OrderByDescending(Function(kvp) kvp.Value).ToDictionary(Function(kvp) kvp.Key, Function(kvp) Math.Round(kvp.Value, 1))
    End Function

    ''' <summary>
    ''' Scores each trip 0-3 and sums the scores per start zone. A trip earns a point for starting
    ''' within two hours of now, one for exceeding 2 km, and one for ending elsewhere than it
    ''' started. The hour test is plain integer comparison, so it does not wrap midnight: at hour 1
    ''' it covers hours 0-3 only.
    ''' </summary>
    Public Function Ds6q7() As List(Of String)
        Dim hour As Integer = DateTime.Now.Hour

        Dim zoneScores As New Dictionary(Of String, Integer)

        For Each ride In scooterData
            Dim score As Integer = 0
            If ride.StartTime.Hour >= hour - 2 AndAlso ride.StartTime.Hour <= hour + 2 Then score += 1
            If ride.DistanceKM > 2 Then score += 1
            If ride.EndLocation <> ride.StartLocation Then score += 1

            If Not zoneScores.ContainsKey(ride.StartLocation) Then
                zoneScores(ride.StartLocation) = score
            Else
                zoneScores(ride.StartLocation) += score
            End If
        Next

        Return zoneScores.OrderByDescending(Function(kvp) kvp.Value).Take(3).Select(Function(kvp) kvp.Key).ToList()
    End Function

    ''' <summary>
    ''' The template receives {0} as the total rides, {1} as the top route and {2} as the padded
    ''' peak hours. A placeholder index above 2 makes AppendFormat throw FormatException. Details
    ''' cover only the first five trips in list order.
    ''' </summary>
    Public Function Hc28F(
    template As String,
    Optional includeDetails As Boolean = False) As String

        Dim builder As New StringBuilder()

        Dim totalRides = Jb25E()
        Dim topRoute = Ln70W()
        Dim peakHoursText = String.Join(", ", Ld08K().Select(Function(h) $"{h:00}:00"))

        builder.AppendFormat(template, totalRides, topRoute, peakHoursText)

        If includeDetails Then
            builder.AppendLine(vbCrLf & "=== Ride Details ===")
            For Each ride In scooterData.Take(5)
                ' F1 prints one decimal, so 2 km appears as "2.0".
                builder.AppendFormat("Ride {0}: {1} ➝ {2}, {3:F1} km" & vbCrLf,
                ride.ScooterID, ride.StartLocation, ride.EndLocation, ride.DistanceKM)
            Next
        End If

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Trips are sorted by start, and only neighbours in that order are compared, measuring from
    ''' the earlier trip's end to the next trip's start. Overlaps give negative gaps and never
    ''' qualify. In the sample every gap is negative (-10, -20, -5 and -15 minutes), so the result
    ''' is empty.
    ''' </summary>
    Public Function q4P8D(minGapMinutes As Integer) As List(Of Tuple(Of DateTime, DateTime))
        Dim idleGaps As New List(Of Tuple(Of DateTime, DateTime))
        Dim sorted = scooterData.OrderBy(Function(r) r.StartTime).ToList()

        For i = 1 To sorted.Count - 1
            Dim prev = sorted(i - 1)
            Dim curr = sorted(i)
            Dim gap = curr.StartTime.Subtract(prev.EndTime)
            If gap.TotalMinutes > minGapMinutes Then
                idleGaps.Add(Tuple.Create(prev.EndTime, curr.StartTime))
            End If
        Next

        Return idleGaps
    End Function

    ''' <summary>
    ''' Draws one dot per zone. Red grows with the zone's count relative to the busiest zone and
    ''' blue shrinks, so the busiest zone is pure red. The caller owns the returned bitmap.
    ''' </summary>
    Public Function w4YLe() As Bitmap

        Dim bmp = New Bitmap(500, 500)
        Dim g = Graphics.FromImage(bmp)
        Dim labelFont = New Font("Arial", 8)
        Dim zoneData = n5QZe()
        Dim maxUsage = zoneData.Values.Max()
        For Each kvp In zoneData
            Dim intensity = CInt((kvp.Value / maxUsage) * 255)
            Dim brush = New SolidBrush(Color.FromArgb(intensity, 0, 255 - intensity))
            ' Clearing the sign bit keeps both positions within 50 to 449.
            Dim hash = kvp.Key.GetHashCode() And Integer.MaxValue
            ' The y position uses the hash divided by 400, so it differs from x. For example, a
            ' masked hash of 1234567 gives x = 167+50 = 217 and y = (3086 mod 400)+50 = 336.
            Dim xPos = (hash Mod 400) + 50
            Dim yPos = ((hash \ 400) Mod 400) + 50
            g.FillEllipse(brush, xPos, yPos, 20, 20)
            brush.Dispose()
            g.DrawString(kvp.Key, labelFont, Brushes.Black, xPos + 5, yPos + 5)
        Next
        labelFont.Dispose()
        g.Dispose()
        Return bmp
    End Function

    ''' <summary>
    ''' The header and rows share one separator, and fields are not quoted. Times drop fractional
    ''' seconds, distance is written with two decimals, and an existing file is overwritten.
    ''' </summary>
    Public Sub Dd29E(
    filePath As String,
    Optional separator As Char = ","c)
        Using writer As New System.IO.StreamWriter(filePath)
            writer.WriteLine(String.Format(
            "ScooterID{0}StartTime{1}EndTime{2}StartLocation{3}EndLocation{4}DistanceKM",
            separator, separator, separator, separator, separator))

            For Each ride In scooterData
                writer.WriteLine(String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}{10:F2}",
                    ride.ScooterID, separator,
                    ride.StartTime.ToString("yyyy-MM-dd HH:mm:ss"), separator,
                    ride.EndTime.ToString("yyyy-MM-dd HH:mm:ss"), separator,
                    ride.StartLocation, separator,
                    ride.EndLocation, separator,
                    ride.DistanceKM))
            Next

        End Using
    End Sub
    Public Function a5GSc(userId As String) As String
        Dim clusters = 5
        ' Masking the sign bit and taking mod 5 yields a cluster number from 0 to 4, based on the
        ' string's hash code.
        Dim cluster = (userId.GetHashCode() And Integer.MaxValue) Mod clusters
        Return $"User likely belongs to Cluster {cluster}"
    End Function

    ''' <summary>
    ''' percentile is a fraction from 0 to 1. The threshold is the sorted duration at position
    ''' ceiling(count*percentile), or the largest duration when that position runs past the end.
    ''' Sample with 0.5: durations 15,15,20,20,25, position 3, threshold 20, so only the 25-minute
    ''' trip is returned. With 1.0 nothing is returned.
    ''' </summary>
    Public Function Wb51A(percentile As Double) As List(Of ScooterTrip)
        Dim sortedDurations = scooterData.Select(Function(r) (r.EndTime - r.StartTime).TotalMinutes).ToList()

        sortedDurations.Sort()
        Dim index = CInt(Math.Ceiling(sortedDurations.Count * percentile))
        Dim threshold = If(index < sortedDurations.Count, sortedDurations(index), sortedDurations.Last())

        Return scooterData.Where(Function(r) (r.EndTime - r.StartTime).TotalMinutes > threshold).ToList()
    End Function
    ''' <summary>
    ''' Builds a new table on every call, with rows in descending count order. The key is joined
    ''' with "|" and split back apart, so zone names containing "|" would not map back to the right
    ''' columns.
    ''' </summary>
    Public Function n3N1P() As DataTable

        Dim flowData = New DataTable("ZoneFlows")
        flowData.Columns.Add("From", GetType(String))
        flowData.Columns.Add("To", GetType(String))
        flowData.Columns.Add("Count", GetType(Integer))

        Dim flowDict = New Dictionary(Of String, Integer)()
        For Each ride In scooterData
            Dim key = $"{ride.StartLocation}|{ride.EndLocation}"
            If flowDict.ContainsKey(key) Then
                flowDict(key) += 1
            Else
                flowDict(key) = 1
            End If
        Next

        For Each kvp In flowDict.OrderByDescending(Function(k) k.Value)
            Dim parts = kvp.Key.Split("|"c)
            flowData.Rows.Add(parts(0), parts(1), kvp.Value)
        Next

        Return flowData
    End Function
    ''' <summary>
    ''' All three slots are always present, even when empty. Hours 5-11 are morning, 12-17
    ''' afternoon, and every other hour, including 0-4, evening. This route key uses "→", unlike the
    ''' "-&gt;" in Ln70W.
    ''' </summary>
    Public Function Yf2k8() As Dictionary(Of String, Dictionary(Of String, Integer))
        Dim patternMap As New Dictionary(Of String, Dictionary(Of String, Integer)) From {
        {"Morning", New Dictionary(Of String, Integer)()},
        {"Afternoon", New Dictionary(Of String, Integer)()},
        {"Evening", New Dictionary(Of String, Integer)()}
    }

        For Each ride In scooterData
            Dim route = $"{ride.StartLocation} → {ride.EndLocation}"
            Dim hour = ride.StartTime.Hour
            Dim slot As String = ""

            Select Case hour
                Case 5 To 11 : slot = "Morning"
                Case 12 To 17 : slot = "Afternoon"
                Case Else : slot = "Evening"
            End Select

            If Not patternMap(slot).ContainsKey(route) Then
                patternMap(slot)(route) = 0
            End If

            patternMap(slot)(route) += 1
        Next

        Return patternMap
    End Function
    ''' <summary>
    ''' For each scooter, gives its summed ride time as a percentage of the hours from the earliest
    ''' trip start to now, rounded to two decimals. Sample example: the earliest start is 90 minutes
    ''' ago, so SC1002's 25 minutes gives 27.78.
    ''' </summary>
    Public Function b4A9K() As Dictionary(Of String, Double)
        Dim scooterUptime = New Dictionary(Of String, TimeSpan)
        Dim uptimePct = New Dictionary(Of String, Double)

        For Each ride In scooterData
            If Not scooterUptime.ContainsKey(ride.ScooterID) Then scooterUptime(ride.ScooterID) = TimeSpan.Zero
            scooterUptime(ride.ScooterID) = scooterUptime(ride.ScooterID).Add(ride.EndTime - ride.StartTime)
        Next

        Dim totalHours = (DateTime.Now - scooterData.Min(Function(r) r.StartTime)).TotalHours

        For Each sid In scooterUptime.Keys
            Dim pct = scooterUptime(sid).TotalHours / totalHours * 100
            uptimePct(sid) = Math.Round(pct, 2)
        Next

        Return uptimePct.OrderByDescending(Function(k) k.Value).ToDictionary(Function(k) k.Key, Function(k) k.Value)
    End Function

    ''' <summary>
    ''' Counts trips per weekday, then gives each day index 0-6 (DayOfWeek numbering, Sunday = 0)
    ''' its count, or 1 if it has none, scaled by a random factor in [1, 1.2). CInt rounds half to
    ''' even; for example, 5 with Rnd 0.5 gives 5.5 and then 6.
    ''' </summary>
    Public Function z2T8Q() As Dictionary(Of Integer, Integer)
        Dim dayGroups = scooterData.GroupBy(Function(r) r.StartTime.DayOfWeek).Select(Function(d) New With {.Day = d.Key, .Count = d.Count()}).ToDictionary(Function(a) a.Day, Function(a) a.Count)
        Dim projection = New Dictionary(Of Integer, Integer)()

        For dayIndex = 0 To 6
            Dim baseVal = If(dayGroups.ContainsKey(dayIndex), dayGroups(dayIndex), 1)
            Dim adjusted = CInt(baseVal * (1 + Rnd() * 0.2))
            projection(dayIndex) = adjusted
        Next

        Return projection
    End Function

    ''' <summary>
    ''' Names are matched case-insensitively, and any unknown name yields a predicate that passes
    ''' everything. Both thresholds are strict: exactly 5 minutes is not short, and exactly 20 is
    ''' not long.
    ''' </summary>
    Public Function q2M0L(filterName As String) As Func(Of ScooterTrip, Boolean)
        Select Case filterName.ToLower()
            Case "short"
                Return Function(r) (r.EndTime - r.StartTime).TotalMinutes < 5
            Case "long"
                Return Function(r) (r.EndTime - r.StartTime).TotalMinutes > 20
            Case "interzone"
                Return Function(r) r.StartLocation <> r.EndLocation
            Case Else
                Return Function(r) True
        End Select
    End Function

    ''' <summary>
    ''' Draws a random short line for each of the first 20 trips, coloured by start zone; positions
    ''' do not come from the data. The control needs to be at least 150 pixels wide and high for the
    ''' Next ranges to be valid. Only ZoneA-ZoneE have colours, so any other start zone makes the
    ''' lookup throw.
    ''' </summary>
    Public Sub c4SPx(pictureBoxControl As Object)

        Dim pic = TryCast(pictureBoxControl, PictureBox)
        If pic Is Nothing Then Exit Sub

        Dim image = New Bitmap(pic.Width, pic.Height)
        Dim g = Graphics.FromImage(image)
        g.Clear(Color.White)
        Dim cols = New Dictionary(Of String, Color) From {{"ZoneA", Color.Red}, {"ZoneB", Color.Blue}, {"ZoneC", Color.Green}, {"ZoneD", Color.Yellow}, {"ZoneE", Color.Purple}}
        Dim rand = New Random()

        For Each r In scooterData.Take(20)
            Dim x1 = rand.Next(50, pic.Width - 100)
            Dim y1 = rand.Next(50, pic.Height - 100)
            Dim x2 = x1 + rand.Next(-50, 50)
            Dim y2 = y1 + rand.Next(-50, 50)
            Using pen As New Pen(cols(r.StartLocation), 2)
                g.DrawLine(pen, x1, y1, x2, y2)
            End Using
        Next

        g.Dispose()
        pic.Image = image
    End Sub

    Public Sub x5ACt(filePath As String)
        ' The "o" format writes round-trip timestamps. The XElement built from a Double writes the
        ' distance in culture-independent form, and Save overwrites the file.
        Dim xml As New System.Xml.Linq.XDocument(
            New System.Xml.Linq.XElement("ScooterRides",
            scooterData.Select(Function(r) New System.Xml.Linq.XElement("Ride",
                New System.Xml.Linq.XAttribute("ScooterID", r.ScooterID),
                New System.Xml.Linq.XElement("StartTime", r.StartTime.ToString("o")),
                New System.Xml.Linq.XElement("EndTime", r.EndTime.ToString("o")),
                New System.Xml.Linq.XElement("StartLocation", r.StartLocation),
                New System.Xml.Linq.XElement("EndLocation", r.EndLocation),
                New System.Xml.Linq.XElement("DistanceKM", r.DistanceKM)
            ))
        )
        )

        xml.Save(filePath)
    End Sub
    ''' <summary>
    ''' Splits the day into bands of 24\clusterCount hours, and leftover hours fold into the last
    ''' band. With 5 clusters the band is 4 hours, so hour 22 maps to 5, is clamped to 4, and the
    ''' last band covers 16-23. clusterCount must be between 1 and 24, or the integer division by
    ''' zero throws.
    ''' </summary>
    Public Function x6D9L(clusterCount As Integer) As List(Of List(Of ScooterTrip))
        Dim clusters = New List(Of List(Of ScooterTrip))(clusterCount)
        For i = 0 To clusterCount - 1
            clusters.Add(New List(Of ScooterTrip)())
        Next

        For Each ride In scooterData
            Dim clusterIndex = ride.StartTime.Hour \ (24 \ clusterCount)
            If clusterIndex >= clusterCount Then clusterIndex = clusterCount - 1
            clusters(clusterIndex).Add(ride)
        Next

        Return clusters
    End Function
    ''' <summary>
    ''' The weather name is matched case-insensitively. CInt rounds half to even, so 7 trips give 9
    ''' when sunny (9.1) and 4 when rainy (4.2).
    ''' </summary>
    Public Function Fn9f0(weather As String) As Integer
        Dim baseCount = scooterData.Count

        Select Case weather.ToLower()
            Case "sunny"
                Return CInt(baseCount * 1.3)
            Case "rainy"
                Return CInt(baseCount * 0.6)
            Case "cloudy"
                Return CInt(baseCount * 0.9)
            Case Else
                Return baseCount
        End Select
    End Function
    Public Function g7PSj() As List(Of Tuple(Of String, String, Integer))
        ' Groups by a value-compared tuple of start and end zone. GroupBy keeps first-seen order
        ' and the sort is stable, so equal counts stay in the order they first appear.
        Return scooterData.GroupBy(Function(r) Tuple.Create(r.StartLocation, r.EndLocation)).Select(Function(g) Tuple.Create(g.Key.Item1, g.Key.Item2, g.Count())).OrderByDescending(Function(t) t.Item3).ToList()
    End Function
    ''' <summary>
    ''' Bin width is ceiling(rounded longest minutes / binCount). Sample with 4 bins: longest 25
    ''' gives width 7 and labels 0-7, 7-14, 14-21, 21-28. Durations 15, 15, 20 and 20 fall in 14-21
    ''' (4), and 25 falls in 21-28 (1). binCount must be positive and the longest trip must round to
    ''' at least a minute, or the width is zero.
    ''' </summary>
    Public Function Gn8x9(binCount As Integer) As Dictionary(Of String, Integer)
        Dim minMinutes = 0
        Dim maxMinutes = CInt(scooterData.Max(Function(r) (r.EndTime - r.StartTime).TotalMinutes))
        Dim binSize = CInt(Math.Ceiling((maxMinutes - minMinutes) / binCount))

        Dim result = New Dictionary(Of String, Integer)()
        For i = 0 To binCount - 1
            Dim startMin = i * binSize
            Dim endMin = (i + 1) * binSize
            Dim label = $"{startMin}-{endMin} mins"
            result(label) = 0
        Next

        For Each r In scooterData
            Dim dur = CInt((r.EndTime - r.StartTime).TotalMinutes)
            ' The label is rebuilt from the clamped index, so it always matches a key created in
            ' the loop above.
            Dim bucketIndex = Math.Min(binCount - 1, dur \ binSize)
            Dim label = $"{bucketIndex * binSize}-{(bucketIndex + 1) * binSize} mins"
            result(label) += 1
        Next

        Return result
    End Function
    ''' <summary>
    ''' Sorts each scooter's trips by start and flags consecutive pairs that begin less than one
    ''' hour apart where the next trip starts in a different zone from where the previous one ended.
    ''' Overlapping pairs have negative idle time and also pass the hour test.
    ''' </summary>
    Public Function Wq69Z(maxIdleHours As Double) As List(Of String)
        Dim warnings = New List(Of String)()
        Dim ridesByScooter = scooterData.GroupBy(Function(r) r.ScooterID).ToDictionary(Function(g) g.Key, Function(g) g.OrderBy(Function(r) r.StartTime).ToList())

        For Each vehicle In ridesByScooter.Keys
            Dim rides = ridesByScooter(vehicle)
            For i = 1 To rides.Count - 1
                Dim prev = rides(i - 1)
                Dim curr = rides(i)

                Dim idleHours = (curr.StartTime - prev.EndTime).TotalHours
                If idleHours < 1 AndAlso prev.EndLocation <> curr.StartLocation Then
                    warnings.Add($"Scooter {vehicle}: Likely misused between {prev.EndLocation} ➝ {curr.StartLocation}")
                End If
            Next
        Next

        Return warnings
    End Function
    Public Function t2M4Q(zones As List(Of String)) As List(Of Object)
        Return New List(Of Object)()
    End Function
    ''' <summary>
    ''' Maps hour to start zone to ride count. Only hours and zones that actually have trips appear.
    ''' </summary>
    Public Function f3Y6D() As Dictionary(Of Integer, Dictionary(Of String, Integer))
        Dim heatmapData = New Dictionary(Of Integer, Dictionary(Of String, Integer))()

        For Each ride In scooterData
            Dim hour = ride.StartTime.Hour
            If Not heatmapData.ContainsKey(hour) Then
                heatmapData(hour) = New Dictionary(Of String, Integer)()
            End If

            If Not heatmapData(hour).ContainsKey(ride.StartLocation) Then
                heatmapData(hour)(ride.StartLocation) = 0
            End If

            heatmapData(hour)(ride.StartLocation) += 1
        Next

        Return heatmapData
    End Function
    Public Function e4B1T() As List(Of ScooterTrip)
        ' The anonymous type has no Key fields, so its members can be assigned after it is
        ' created.
        Dim tukey = New With {.Lower = 0.0, .Upper = 0.0}
        Dim durations = scooterData.Select(Function(r) (r.EndTime - r.StartTime).TotalMinutes).ToList()
        durations.Sort()

        ' CInt rounds half to even. Sample with 5 durations (15,15,20,20,25): q1 is taken at
        ' position 1 (15) and q3 at position 4 (25), so IQR is 10 and the fences are 0 and 40,
        ' leaving no outliers.
        Dim q1Index = CInt(durations.Count * 0.25)
        Dim q3Index = CInt(durations.Count * 0.75)

        Dim q1 = durations(q1Index)
        Dim q3 = durations(q3Index)
        Dim iqr = q3 - q1

        tukey.Lower = q1 - 1.5 * iqr
        tukey.Upper = q3 + 1.5 * iqr

        Return scooterData.Where(Function(r)
                                     Dim dur = (r.EndTime - r.StartTime).TotalMinutes
                                     Return dur < tukey.Lower OrElse dur > tukey.Upper
                                 End Function).ToList()
    End Function
    ''' <summary>
    ''' Compares each unordered pair once, with j after i, and only pairs sharing both start and end
    ''' zone. The ratio is earlier-listed duration over later-listed duration, so 30 and 15 minutes
    ''' with minRatio 2 qualifies, but the reverse order gives 0.5. Pairs whose second duration is
    ''' zero are skipped.
    ''' </summary>
    Public Function Yb30X(minRatio As Double) As List(Of Tuple(Of ScooterTrip, ScooterTrip))
        Dim pairs = New List(Of Tuple(Of ScooterTrip, ScooterTrip))()

        For i = 0 To scooterData.Count - 1
            For j = i + 1 To scooterData.Count - 1
                Dim r1 = scooterData(i)
                Dim r2 = scooterData(j)

                If r1.StartLocation = r2.StartLocation AndAlso r1.EndLocation = r2.EndLocation Then
                    Dim d1 = r1.EndTime - r1.StartTime
                    Dim d2 = r2.EndTime - r2.StartTime

                    If d2.TotalMinutes > 0 Then
                        Dim ratio = d1.TotalMinutes / d2.TotalMinutes
                        If ratio >= minRatio Then
                            pairs.Add(Tuple.Create(r1, r2))
                        End If
                    End If
                End If
            Next
        Next

        Return pairs
    End Function
    ''' <summary>
    ''' Holds the same counts as n3N1P, nested as start zone, then end zone, then count.
    ''' </summary>
    Public Function Cx98R() As Dictionary(Of String, Dictionary(Of String, Integer))
        Dim hub = New Dictionary(Of String, Dictionary(Of String, Integer))()

        For Each ride In scooterData
            If Not hub.ContainsKey(ride.StartLocation) Then
                hub(ride.StartLocation) = New Dictionary(Of String, Integer)()
            End If

            Dim flows = hub(ride.StartLocation)
            If Not flows.ContainsKey(ride.EndLocation) Then
                flows(ride.EndLocation) = 0
            End If

            flows(ride.EndLocation) += 1
        Next

        Return hub
    End Function
    ''' <summary>
    ''' Like y0YSo, but the rates are 20%, 10% and 5%, and each value is rounded before sorting. A
    ''' count of 2 over 3 periods gives 2*1.05^3 = 2.315, shown as 2.3.
    ''' </summary>
    Public Function Me17D(periods As Integer) As Dictionary(Of String, Double)
        Dim zoneData = n5QZe()
        Dim forecast = New Dictionary(Of String, Double)

        For Each kvp In zoneData
            Dim growthRate = If(kvp.Value > 50, 1.2, If(kvp.Value > 20, 1.1, 1.05))
            Dim predicted = kvp.Value * Math.Pow(growthRate, periods)
            forecast(kvp.Key) = Math.Round(predicted, 1)
        Next

        Return forecast.OrderByDescending(Function(kvp) kvp.Value).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
    End Function
    ''' <summary>
    ''' Combines the criteria that are present with AND. Absent keys add nothing, and an empty
    ''' dictionary gives a pass-all predicate because All over no filters is True. Values are
    ''' converted from Object when assigned, so a value that cannot convert throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Sb40P(criteria As Dictionary(Of String, Object)) As Func(Of ScooterTrip, Boolean)
        Dim filters = New List(Of Func(Of ScooterTrip, Boolean))()

        If criteria.ContainsKey("minDuration") Then
            Dim minMins As Double = criteria("minDuration")
            filters.Add(Function(r) (r.EndTime - r.StartTime).TotalMinutes >= minMins)
        End If

        If criteria.ContainsKey("startZone") Then
            Dim zone As String = criteria("startZone")
            filters.Add(Function(r) r.StartLocation.Equals(zone, StringComparison.OrdinalIgnoreCase))
        End If

        If criteria.ContainsKey("endZone") Then
            Dim zone As String = criteria("endZone")
            filters.Add(Function(r) r.EndLocation.Equals(zone, StringComparison.OrdinalIgnoreCase))
        End If

        Return Function(ride) filters.All(Function(f) f(ride))
    End Function

    ''' <summary>
    ''' Draws 24 columns, each 600\24 = 25 pixels wide. The red channel scales with the hour's count
    ''' relative to the busiest hour; for example, 3 of a maximum 5 gives 153. When there are no
    ''' rides the maximum falls back to 0 and the divisor to 1. The caller owns the bitmap.
    ''' </summary>
    Public Function Jn24R() As Bitmap
        Dim width = 600
        Dim height = 200
        Dim bmp = New Bitmap(width, height)
        Dim g = Graphics.FromImage(bmp)
        g.Clear(Color.White)

        Dim hourlyDensity = scooterData.
        GroupBy(Function(r) r.StartTime.Hour).
        ToDictionary(Function(hourRides) hourRides.Key, Function(hourRides) hourRides.Count())

        Dim maxRides = hourlyDensity.Values.DefaultIfEmpty(0).Max()

        For hour As Integer = 0 To 23
            Dim rideCount = If(hourlyDensity.ContainsKey(hour), hourlyDensity(hour), 0)
            Dim intensity = CInt((rideCount / (If(maxRides = 0, 1, maxRides))) * 255)
            Dim heatColor = Color.FromArgb(intensity, 50, 100)

            Using brush As New SolidBrush(heatColor), labelFont As New Font("Arial", 8)
                Dim xWidth = width \ 24
                Dim xStart = hour * xWidth
                g.FillRectangle(brush, xStart, 0, xWidth, height)
                g.DrawString(hour.ToString(), labelFont, Brushes.Black, xStart + 2, 2)
            End Using
        Next

        g.Dispose()
        Return bmp
    End Function

    ''' <summary>
    ''' The window is always the last seven stored durations (or fewer if there are fewer), and the
    ''' list never grows. Every step therefore shares the same base average plus independent noise
    ''' in [-5, 5).
    ''' </summary>
    Public Function f9B3C(steps As Integer) As List(Of Double)
        Dim durations = scooterData.Select(Function(r) (r.EndTime - r.StartTime).TotalMinutes).ToList()
        Dim forecast = New List(Of Double)()
        Dim rnd = New Random()

        For i = 1 To steps
            Dim nextAvg = durations.Skip(Math.Max(0, durations.Count - 7)).Take(7).Average()
            Dim trend = rnd.NextDouble() * 10 - 5
            forecast.Add(nextAvg + trend)
        Next

        Return forecast
    End Function

    Public Function o1DYi(bucketCount As Integer) As List(Of List(Of ScooterTrip))
        Dim buckets = New List(Of List(Of ScooterTrip))(bucketCount)
        For i = 0 To bucketCount - 1
            buckets.Add(New List(Of ScooterTrip)())
        Next

        For Each ride In scooterData
            ' The \ operator first rounds the Double to a whole number (half to even), then
            ' divides. So 1.8 km becomes 2\2 = 1, and 0.9 becomes 1\2 = 0. Mod wraps larger
            ' values: with 3 buckets, 7.0 km gives 3 Mod 3 = 0.
            Dim index = CInt(ride.DistanceKM \ 2) Mod bucketCount
            If index >= bucketCount Then index = bucketCount - 1
            buckets(index).Add(ride)
        Next

        Return buckets
    End Function
    ''' <summary>
    ''' Scores each trip by its absolute distance from the median divided by the median absolute
    ''' deviation; with an even count the median is the upper middle value. Sample: median 2.5, MAD
    ''' 0.4. With threshold 1.6, 1.8 km (1.75) is returned but 3.1 km (about 1.5) is not. A MAD of
    ''' zero produces infinity, or NaN for trips at the median.
    ''' </summary>
    Public Function m8NHw(threshold As Double) As List(Of ScooterTrip)
        Dim distances = scooterData.Select(Function(r) r.DistanceKM).ToList()
        distances.Sort()
        Dim median = distances(distances.Count \ 2)

        Dim deviations = distances.Select(Function(d) Math.Abs(d - median)).ToList()
        deviations.Sort()
        Dim mad = deviations(deviations.Count \ 2)

        Return scooterData.Where(Function(r)
                                     Dim deviation = Math.Abs(r.DistanceKM - median) / mad
                                     Return deviation > threshold
                                 End Function).ToList()
    End Function
    ''' <summary>
    ''' Replaces each ${Name} with that property's value via reflection; names are case-sensitive
    ''' and unknown ones become empty. For example, "${ScooterID} to ${EndLocation}" gives "SC1001
    ''' to ZoneB" for the first sample trip. A property whose value is null throws on ToString.
    ''' </summary>
    Public Function Nw0x4(template As String,
    ride As ScooterTrip) As String

        Dim pattern = "\$\{(\w+)\}"
        Return System.Text.RegularExpressions.Regex.Replace(template, pattern,
        Function(m)
            Dim propName = m.Groups(1).Value
            Dim prop = ride.GetType().GetProperty(propName)
            Return If(prop IsNot Nothing, prop.GetValue(ride).ToString(), "")
        End Function)
    End Function

    ''' <summary>
    ''' Chainable filter. The constructor copies the list, so filtering never changes the caller's
    ''' list, though the trip objects are shared. Each filter narrows the stored list and returns
    ''' the same instance, so successive calls accumulate, and e6XJr hands back that internal list.
    ''' </summary>
    Public Class r4W8E

        Private currentList As List(Of ScooterTrip)
        Public Sub New(data As List(Of ScooterTrip))
            currentList = New List(Of ScooterTrip)(data)
        End Sub
        Public Function k8EWt(zone As String) As r4W8E
            currentList = currentList.Where(
            Function(r) r.StartLocation.Equals(zone, StringComparison.OrdinalIgnoreCase)).ToList()
            Return Me
        End Function
        Public Function Bo05E(zone As String) As r4W8E
            currentList = currentList.Where(
            Function(r) r.EndLocation.Equals(zone, StringComparison.OrdinalIgnoreCase)).ToList()
            Return Me
        End Function
        Public Function Rs2q8(maxMinutes As Integer) As r4W8E
            currentList = currentList.Where(
            Function(r) (r.EndTime - r.StartTime).TotalMinutes < maxMinutes).ToList()
            Return Me
        End Function
        Public Function e6XJr() As List(Of ScooterTrip)
            Return currentList
        End Function
    End Class
    ''' <summary>
    ''' Marker attribute with no members. Nm0g1 searches only ScooterTrip properties that carry it.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class m8KLx
        Inherits Attribute
    End Class
    Public Class Nm0g1

        ''' <summary>
        ''' Returns an empty list when the property does not exist or lacks the marker. Otherwise it
        ''' keeps rides whose value text contains the search text case-insensitively, skipping null
        ''' values; for example, "zone" matches "ZoneA".
        ''' </summary>
        Public Shared Function c9G0B(
        rides As List(Of ScooterTrip),
        propertyName As String,
        searchValue As Object) As List(Of ScooterTrip)

            Dim result As New List(Of ScooterTrip)()
            Dim rideType = GetType(ScooterTrip)
            Dim prop = rideType.GetProperty(propertyName)
            If prop Is Nothing OrElse Not Attribute.IsDefined(prop, GetType(m8KLx)) Then Return result

            For Each ride In rides
                Dim value = prop.GetValue(ride)
                If value IsNot Nothing Then
                    If value.ToString().IndexOf(searchValue.ToString(), StringComparison.OrdinalIgnoreCase) >= 0 Then
                        result.Add(ride)
                    End If
                End If
            Next

            Return result
        End Function
    End Class

End Class
End Namespace
