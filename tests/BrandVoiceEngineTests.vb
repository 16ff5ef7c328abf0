Imports AIBrandVoiceCore
Imports AIBrandVoiceCore.BrandVoiceEngine

' One class, so that no two engines write BrandVoiceEngine.log at once.
Public Class BrandVoiceEngineTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for every test, so each test gets its own unique temp XML path.
    ''' </summary>
    Private ReadOnly configPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
    ''' <summary>
    ''' No file exists at this path yet. The first test still expects the engine to be initialised
    ''' with the four default profiles.
    ''' </summary>
    Private ReadOnly engine As New BrandVoiceEngine(configPath)

    ''' <summary>
    ''' File.Delete does not throw for a missing file, so tests that never save clean up without
    ''' error.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(configPath)
    End Sub

    ''' <summary>
    ''' Turns the event-based ProcessTextAsync into a plain return value. A handler completes a
    ''' TaskCompletionSource with e.Text, the helper waits up to 5 seconds, and then it
    ''' unsubscribes, so later calls do not hit a source that has already finished. TrySetResult
    ''' tolerates the event firing more than once.
    ''' </summary>
    Private Function Rewrite(text As String, platform As String) As String
        Dim done As New Threading.Tasks.TaskCompletionSource(Of String)()
        Dim handler As EventHandler(Of ToneAdjustmentEventArgs) = Sub(sender, e) done.TrySetResult(e.Text)
        AddHandler engine.ToneAdjustmentCompleted, handler
        ' The call is not awaited; the rewritten text comes back only through
        ' ToneAdjustmentCompleted.
        engine.ProcessTextAsync(text, platform)
        Assert.True(done.Task.Wait(5000), "ToneAdjustmentCompleted was not raised")
        RemoveHandler engine.ToneAdjustmentCompleted, handler
        Return done.Task.Result
    End Function

    <Fact>
    Public Sub ANewEngineHoldsTheDefaultProfiles()
        Assert.True(engine.IsInitialized)
        Assert.Equal({"LinkedIn", "TikTok", "Twitter", "Instagram"}, engine.VoiceProfiles.Keys)
        Assert.Equal(ToneType.Vibrant, engine.VoiceProfiles("Instagram").Tone)
    End Sub

    <Fact>
    Public Sub RewritesTextInThePlatformsToneAndRefusesEmptyText()
        ' Each platform's tone gives a fixed rewrite. Twitter also trims the outer spaces, while
        ' an unknown platform such as Mastodon returns the input unchanged, spaces included.
        Assert.Equal("Greetings, this is excellent. Greetings team.", Rewrite("hey, this is cool! hi team.", "LinkedIn"))
        Assert.Equal("Yo! team!!! #fun #engaging #trendy", Rewrite("hi team.", "TikTok"))
        Assert.Equal("pls be chill", Rewrite(" please be professional ", "Twitter"))
        Assert.Equal("Looks amazing✨ *visual* *inspirational*", Rewrite("Looks nice.", "Instagram"))
        Assert.Equal(" hey, cool! ", Rewrite(" hey, cool! ", "Mastodon"))

        ' Whitespace-only text and text of 10001 characters must both be turned away before
        ' ToneAdjustmentStarted fires, so the accepted length is at most 10000.
        Dim started = False
        AddHandler engine.ToneAdjustmentStarted, Sub(sender, e) started = True
        engine.ProcessTextAsync("   ", "LinkedIn")
        engine.ProcessTextAsync(New String("a"c, 10001), "LinkedIn")
        Assert.False(started)
    End Sub

    <Fact>
    Public Sub FormalToneCapitalisesKeywordsAndEndsWithOnePeriod()
        ' The LinkedIn keywords are upper-cased and a single period is added to text without one.
        ' The capitalised "Hey" is left alone, unlike the lower-case "hey" rewritten in the
        ' previous test.
        Assert.Equal("Hey, a PROFESSIONAL and CONCISE note.", Rewrite("Hey, a professional and concise note", "LinkedIn"))
    End Sub

    <Fact>
    Public Sub SavedProfilesLoadBackIntoAnotherEngine()
        ' Three kinds of change are made, a number, an added keyword and an emptied list, so the
        ' round trip covers each, including an empty keyword list.
        engine.VoiceProfiles("TikTok").ToneIntensity = 0.4
        engine.VoiceProfiles("Twitter").Keywords.Add("sharp")
        engine.VoiceProfiles("LinkedIn").Keywords.Clear()
        engine.SaveConfiguration()
        Assert.StartsWith("<?xml", File.ReadAllText(configPath))

        Dim other As New BrandVoiceEngine(configPath)
        other.LoadConfiguration()
        Assert.Equal({"LinkedIn", "TikTok", "Twitter", "Instagram"}, other.VoiceProfiles.Keys)
        Assert.Equal(0.4, other.VoiceProfiles("TikTok").ToneIntensity)
        Assert.Equal(ToneType.Playful, other.VoiceProfiles("TikTok").Tone)
        Assert.Equal({"witty", "brief", "sharp"}, other.VoiceProfiles("Twitter").Keywords)
        Assert.Empty(other.VoiceProfiles("LinkedIn").Keywords)
        ' The original engine reloads the saved file too. With LinkedIn's keywords now empty, "hi"
        ' becomes just "Greetings." and nothing is capitalised.
        engine.LoadConfiguration()
        Assert.Equal("Greetings.", Rewrite("hi", "LinkedIn"))
    End Sub

    <Fact>
    Public Sub AMissingFileGivesTheDefaults()
        ' No file exists at configPath here, so loading restores all four defaults, including the
        ' removed LinkedIn profile with its 0.8 intensity.
        engine.VoiceProfiles.Remove("LinkedIn")
        engine.LoadConfiguration()
        Assert.Equal(4, engine.VoiceProfiles.Count)
        Assert.Equal(0.8, engine.VoiceProfiles("LinkedIn").ToneIntensity)
    End Sub

    <Theory>
    <InlineData("<VoiceEngineConfig>|<Tone>Formal</Tone>")>
    <InlineData("<Profile>|<Name>A</Name>|</Profile>|<Profile>|<Name>A</Name>|</Profile>")>
    <InlineData("<Profile>|<Name>A</Name>|<Tone>Loud</Tone>|</Profile>")>
    Public Sub ABrokenFileLeavesTheProfilesAndReportsTheError(lines As String)
        ' Each case is broken in a different way: an unclosed root, a duplicate profile name, or
        ' an unknown tone. The '|' separators become line breaks. The test expects exactly one
        ' ErrorOccurred, the four profiles untouched, and the error counted in the summary.
        File.WriteAllLines(configPath, lines.Split("|"c))
        Dim errors As New List(Of String)()
        AddHandler engine.ErrorOccurred, Sub(sender, e) errors.Add(e.ErrorMessage)
        engine.LoadConfiguration()
        Assert.Single(errors)
        Assert.Equal(4, engine.VoiceProfiles.Count)
        Assert.Contains("Total Errors: 1", engine.GenerateAnalyticsSummary())
    End Sub

    <Fact>
    Public Sub SummaryCountsEachTonesUseAndAverageIntensity()
        Rewrite("hi", "LinkedIn")
        engine.VoiceProfiles("LinkedIn").ToneIntensity = 0.6
        Rewrite("hi", "LinkedIn")
        Rewrite("hi", "TikTok")
        ' The expected lines are a header, the activity count, the error count, then one line per
        ' tone used, in order of first use. Formal averages (0.8 + 0.6) / 2 = 0.7 and TikTok's
        ' Playful 0.9. The {0.7:F2} formatting uses the current culture, the same as the engine.
        Dim summary = engine.GenerateAnalyticsSummary().Split({Environment.NewLine}, StringSplitOptions.None)
        Assert.StartsWith("Analytics Summary - ", summary(0))
        Assert.Matches("^Total Activities: [1-9]\d*$", summary(1))
        Assert.Equal("Total Errors: 0", summary(2))
        Assert.Equal({$"Tone Formal: Used 2 times, Avg Intensity: {0.7:F2}", $"Tone Playful: Used 1 times, Avg Intensity: {0.9:F2}"}, summary.Skip(3))
    End Sub

    <Fact>
    Public Sub SwitchingPlatformLogsItsProfile()
        ' Setting CurrentPlatform appends two log lines: the profile's settings, then the platform
        ' line. An unknown platform logs Neutral at 0.5 with no keywords. The log sits in the
        ' working directory and is shared by every engine.
        engine.CurrentPlatform = "Twitter"
        Dim log = File.ReadAllLines("BrandVoiceEngine.log")
        Assert.EndsWith($"Applied tone settings: Tone: Casual; Intensity: {0.7}; Keywords: witty, brief", log(log.Length - 2))
        Assert.EndsWith("Adjusted settings for platform: Twitter", log.Last())
        engine.CurrentPlatform = "Myspace"
        Assert.EndsWith($"Applied tone settings: Tone: Neutral; Intensity: {0.5}; Keywords: ", File.ReadAllLines("BrandVoiceEngine.log").Last())
    End Sub
End Class
