Imports System.IO
Imports System.Text.RegularExpressions

Namespace AIBrandVoiceCore
''' <summary>
''' Holds per-platform voice profiles, rewrites text by tone, and saves and loads profiles as
''' line-based XML. Outcomes are reported through events and a local log file rather than
''' exceptions.
''' </summary>
Public Class BrandVoiceEngine
    ' Properties
    ' Public, accessible to event subscribers
    Public Property VoiceProfiles As Dictionary(Of String, VoiceProfile) ' Platform-specific voice settings
        Get
            ' The first read creates an empty dictionary, so reads before InitializeEngine return
            ' an empty set rather than Nothing.
            If _voiceProfiles Is Nothing Then
                _voiceProfiles = New Dictionary(Of String, VoiceProfile)()
                LogInfo("VoiceProfiles getter initialized dictionary")
            End If
            Return _voiceProfiles
        End Get
        Set(value As Dictionary(Of String, VoiceProfile))
            ' Every assignment raises ConfigurationLoaded. InitializeEngine, and LoadConfiguration
            ' when the file exists, therefore notify subscribers twice: once here and once
            ' explicitly.
            _voiceProfiles = value
            LogInfo("VoiceProfiles setter updated with " & value.Count & " profiles")
            ' Notify subscribers of configuration change
            RaiseEvent ConfigurationLoaded(Me, New ConfigurationLoadEventArgs("Voice profiles updated"))
        End Set
    End Property

    Public Property IsInitialized As Boolean ' Prevents duplicate initialization
        Get
            Return _isInitialized
        End Get
        Set(value As Boolean)
            _isInitialized = value
            LogInfo("IsInitialized set to " & value.ToString())
        End Set
    End Property

    Public Property CurrentPlatform As String ' Tracks active platform
        Get
            Return _currentPlatform
        End Get
        Set(value As String)
            ' The adjustment and logging run on every assignment, even when the value is
            ' unchanged.
            _currentPlatform = value
            LogInfo("CurrentPlatform set to " & value)
            ' Adjust settings dynamically when platform changes
            AdjustPlatformSpecificSettings(value)
        End Set
    End Property

    ' Private fields, hidden from external classes
    Private _voiceProfiles As Dictionary(Of String, VoiceProfile)
    ''' <summary>
    ''' The instance is created with the field, so logging from the property accessors works before
    ''' InitializeEngine runs.
    ''' </summary>
    Private _analyticsData As New AnalyticsData()
    Private _configPath As String
    Private _isInitialized As Boolean
    Private _currentPlatform As String
    Private _logFile As String = "BrandVoiceEngine.log" ' Local log file for tracking

    ' Events
    ' Notify subscribers of tone adjustment status
    Public Event ToneAdjustmentStarted As EventHandler(Of ToneAdjustmentEventArgs)
    Public Event ToneAdjustmentCompleted As EventHandler(Of ToneAdjustmentEventArgs)

    ' Notify subscribers of status changes (e.g., initialization complete)
    Public Event ConfigurationLoaded As EventHandler(Of ConfigurationLoadEventArgs)

    ' Used to propagate errors (e.g., invalid profiles) to subscribers
    Public Event ErrorOccurred As EventHandler(Of ErrorEventArgs)

    ' Methods
    ' Keeps the path that SaveConfiguration and LoadConfiguration use, then loads the defaults
    Public Sub New(configPath As String)
        _configPath = configPath
        InitializeEngine()
    End Sub

    ' Worker method to initialize engine, load profiles, and apply defaults
    Private Sub InitializeEngine()
        Try
            ' Initialize settings and state variables
            _voiceProfiles = New Dictionary(Of String, VoiceProfile)()
            ' Fields are set directly, which skips the property setters and their logging. If
            ' LoadDefaultProfiles throws, _isInitialized stays False.
            _isInitialized = False
            ' Setting the field skips the platform adjustment the property would run. "Default" is
            ' not one of the default profile keys.
            _currentPlatform = "Default"

            ' Load default profiles for platforms like LinkedIn, TikTok, Twitter, and Instagram
            LoadDefaultProfiles()

            ' Mark engine as initialized
            _isInitialized = True
            LogInfo("Engine initialized successfully")

            ' Notify subscribers of successful initialization
            RaiseEvent ConfigurationLoaded(Me, New ConfigurationLoadEventArgs("Engine initialized"))
        Catch ex As Exception
            ' Log and propagate initialization errors
            LogError("InitializeEngine", ex)
            ' Errors are reported through ErrorOccurred and not rethrown, so the calling code
            ' returns normally.
            RaiseEvent ErrorOccurred(Me, New ErrorEventArgs(ex.Message))
        End Try
    End Sub

    ' Private worker method to load default voice profiles into the dictionary
    Private Sub LoadDefaultProfiles()
        ' Configure tone and intensity for each platform using Value object lists
        ' Add predefined profiles for LinkedIn, TikTok, Twitter, and Instagram
        Dim defaultProfiles As New Dictionary(Of String, VoiceProfile) From {
            {"LinkedIn", New VoiceProfile("LinkedIn", ToneType.Formal, 0.8, New List(Of String) From {"professional", "concise"})},
            {"TikTok", New VoiceProfile("TikTok", ToneType.Playful, 0.9, New List(Of String) From {"fun", "engaging", "trendy"})},
            {"Twitter", New VoiceProfile("Twitter", ToneType.Casual, 0.7, New List(Of String) From {"witty", "brief"})},
            {"Instagram", New VoiceProfile("Instagram", ToneType.Vibrant, 0.85, New List(Of String) From {"visual", "inspirational"})}
        }

        ' Assign the configured profiles to the engine's property
        VoiceProfiles = defaultProfiles

        ' Log the number of profiles loaded for debugging
        LogInfo("Loaded " & defaultProfiles.Count & " default voice profiles")
    End Sub

    ' Worker method to adjust voice settings for a specific platform
    Private Sub AdjustPlatformSpecificSettings(platform As String)
        Try
            ' Check if a profile exists for the platform
            If VoiceProfiles.ContainsKey(platform) Then
                ' Retrieve the platform-specific profile
                Dim profile = VoiceProfiles(platform)

                ' Apply profile settings dynamically
                ApplyToneSettings(profile)

                LogInfo("Adjusted settings for platform: " & platform)
            Else
                ' Log a notice if no profile exists for the platform
                LogInfo("No profile found for platform: " & platform & ". Using default settings.")

                ' Apply default settings as fallback
                ApplyToneSettings(New VoiceProfile("Default", ToneType.Neutral, 0.5, New List(Of String)()))
            End If
        Catch ex As Exception
            ' Log and propagate errors
            LogError("AdjustPlatformSpecificSettings", ex)
            RaiseEvent ErrorOccurred(Me, New ErrorEventArgs(ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' This only logs the profile; it changes no engine state.
    ''' </summary>
    Private Sub ApplyToneSettings(profile As VoiceProfile)
        ' Apply tone settings from the profile to the engine
        Dim settings As New List(Of String)()
        settings.Add("Tone: " & profile.Tone.ToString())
        settings.Add("Intensity: " & profile.ToneIntensity.ToString())
        settings.Add("Keywords: " & String.Join(", ", profile.Keywords))

        ' Log the applied settings for tracking
        LogInfo("Applied tone settings: " & String.Join("; ", settings))
    End Sub



    ' Worker method to log successful actions
    Private Sub LogInfo(message As String)
        ' The file is opened and closed on each call, appending to a path relative to the working
        ' directory. ActivityCount rises only after a successful write, so it counts log lines,
        ' not user actions. A failed write is reported through ErrorOccurred rather than thrown.
        Try
            ' Log the message to the local log file
            Using writer As StreamWriter = New StreamWriter(_logFile, True)
                writer.WriteLine(String.Format("{0:yyyy-MM-dd HH:mm:ss} - INFO: {1}", DateTime.Now, message))
            End Using

            ' Update analytics for info events
            _analyticsData.IncrementActivityCount(message)
        Catch ex As Exception
            ' If logging fails, notify subscribers of the logging error
            RaiseEvent ErrorOccurred(Me, New ErrorEventArgs("Logging failed: " & ex.Message))
        End Try
    End Sub

    ' Worker method to log errors locally for debugging and analytics
    Private Sub LogError(methodName As String, ex As Exception)
        ' Its catch neither logs nor raises events, so a failing log file cannot loop back here.
        ' ErrorCount rises only if the write succeeded.
        Try
            ' Log detailed error information to the local log file
            Using writer As StreamWriter = New StreamWriter(_logFile, True)
                writer.WriteLine(String.Format("{0:yyyy-MM-dd HH:mm:ss} - ERROR in {1}: {2}", DateTime.Now, methodName, ex.Message))
                writer.WriteLine(String.Format("StackTrace: {0}", ex.StackTrace))
            End Using

            ' Update analytics with error details
            _analyticsData.IncrementErrorCount(methodName, ex.Message)
        Catch logEx As Exception
            ' Suppress further errors in logging to avoid recursion
        End Try
    End Sub

    Public Sub SaveConfiguration()
        Try
            ' Initialize a list to hold configuration lines
            Dim configLines As New List(Of String)()

            ' Add XML header and root element
            configLines.Add("<?xml version=""1.0"" encoding=""utf-8""?>")
            configLines.Add("<VoiceEngineConfig>")

            ' Serialize each profile in the dictionary
            For Each kvp In VoiceProfiles
                Dim profile = kvp.Value

                configLines.Add("  <Profile>")
                ' The dictionary key is written, not profile.Name; loading sets it as both the key
                ' and the profile's Name.
                configLines.Add($"    <Name>{kvp.Key}</Name>")
                configLines.Add($"    <Tone>{profile.Tone}</Tone>")
                ' Intensity is written and parsed with the invariant culture, so a file saved
                ' under one culture loads under another.
                configLines.Add($"    <Intensity>{profile.ToneIntensity.ToString(Globalization.CultureInfo.InvariantCulture)}</Intensity>")
                ' Keywords are joined and split on commas, so a keyword containing a comma loads
                ' back as two. An empty list saves as an empty element and loads as an empty list.
                configLines.Add($"    <Keywords>{String.Join(",", profile.Keywords)}</Keywords>")
                configLines.Add("  </Profile>")
            Next

            ' Close the root element
            configLines.Add("</VoiceEngineConfig>")

            ' Write the XML configuration to the file
            File.WriteAllLines(_configPath, configLines)
            LogInfo("Configuration saved to " & _configPath)
        Catch ex As Exception
            ' Log and propagate serialization errors
            LogError("SaveConfiguration", ex)
            RaiseEvent ErrorOccurred(Me, New ErrorEventArgs(ex.Message))
        End Try
    End Sub

    ' Worker method to handle deserialization of profiles
    Public Sub LoadConfiguration()
        ' A missing file loads the defaults, replacing any profiles already present. A parse
        ' failure leaves the current profiles in place.
        Try
            ' Check if the config file exists
            If File.Exists(_configPath) Then
                ' Read all lines from the file
                Dim lines As String() = File.ReadAllLines(_configPath)

                ' Initialize a dictionary to hold the profiles
                Dim profiles As New Dictionary(Of String, VoiceProfile)()

                ' Temporary object for deserialization
                Dim currentProfile As VoiceProfile = Nothing
                ' Name carries over between profiles, so a profile without its own Name line
                ' reuses the previous name and collides with it in Add.
                Dim currentPlatform As String = ""

                ' Iterate through each line to parse XML
                For Each line As String In lines
                    ' Parsing is line-based, so each element must sit on its own line, as
                    ' SaveConfiguration writes it. A Tone, Intensity or Keywords line before any
                    ' Profile line meets a null profile, and a duplicate Name makes Add throw. In
                    ' both cases the catch runs before VoiceProfiles is assigned, so the current
                    ' profiles stay as they were.
                    If line.Contains("<Profile>") Then
                        ' Start a new profile
                        currentProfile = New VoiceProfile("", ToneType.Neutral, 0.5, New List(Of String))

                    ElseIf line.Contains("<Name>") Then
                        ' Extract the platform name
                        currentPlatform = line.Split(">"c)(1).Split("<"c)(0)

                    ElseIf line.Contains("<Tone>") Then
                        ' Extract the tone and parse it as an enum
                        currentProfile.Tone = [Enum].Parse(GetType(ToneType), line.Split(">"c)(1).Split("<"c)(0))

                    ElseIf line.Contains("<Intensity>") Then
                        ' Extract the intensity and parse it as a double
                        currentProfile.ToneIntensity = Double.Parse(line.Split(">"c)(1).Split("<"c)(0), Globalization.CultureInfo.InvariantCulture)

                    ElseIf line.Contains("<Keywords>") Then
                        ' Extract the keywords and split into a list
                        currentProfile.Keywords = line.Split(">"c)(1).Split("<"c)(0).Split({","c}, StringSplitOptions.RemoveEmptyEntries).ToList()

                    ElseIf line.Contains("</Profile>") Then
                        ' End of profile; name it and add it to the dictionary
                        currentProfile.Name = currentPlatform
                        profiles.Add(currentPlatform, currentProfile)
                    End If
                Next

                ' Assign the loaded profiles to the engine
                VoiceProfiles = profiles
                LogInfo("Loaded configuration from " & _configPath)

                ' Notify subscribers of successful configuration load
                RaiseEvent ConfigurationLoaded(Me, New ConfigurationLoadEventArgs("Configuration loaded"))
            Else
                ' Log missing configuration file and fall back to defaults
                LogInfo("Configuration file not found. Using default profiles.")
                LoadDefaultProfiles()
            End If
        Catch ex As Exception
            ' Log and propagate deserialization errors
            LogError("LoadConfiguration", ex)
            RaiseEvent ErrorOccurred(Me, New ErrorEventArgs(ex.Message))
        End Try
    End Sub

    ' Worker method to process text tone asynchronously
    Public Async Sub ProcessTextAsync(text As String, platform As String)
        ' An Async Sub cannot be awaited and returns to its caller at the first Await, so failures
        ' reach callers only through ErrorOccurred. Text that fails validation is only logged.
        If Not ValidateInputText(text) Then Return
        Try
            ' Notify subscribers of the start of the text processing operation
            RaiseEvent ToneAdjustmentStarted(Me, New ToneAdjustmentEventArgs(platform, text))
            ' ToneAdjustmentStarted fires before the platform switch. The setter then runs
            ' AdjustPlatformSpecificSettings, which only logs.
            CurrentPlatform = platform ' Set current platform

            ' Run text tone adjustment in the background
            Dim adjustedText = Await Task.Run(Function() AdjustTextTone(text, platform))

            ' Log successful adaptation
            LogInfo("Text processed for platform " & platform & ": " & adjustedText)

            ' Notify subscribers of the completed operation
            RaiseEvent ToneAdjustmentCompleted(Me, New ToneAdjustmentEventArgs(platform, adjustedText))
        Catch ex As Exception
            ' Log and propagate errors
            LogError("ProcessTextAsync", ex)
            RaiseEvent ErrorOccurred(Me, New ErrorEventArgs(ex.Message))
        End Try
    End Sub

    ' Worker method to adjust text tone based on platform-specific settings
    Private Function AdjustTextTone(text As String, platform As String) As String
        ' Verify if a profile exists for the platform
        If Not VoiceProfiles.ContainsKey(platform) Then
            LogInfo("No profile for platform: " & platform)
            Return text
        End If

        ' Retrieve profile settings
        Dim profile = VoiceProfiles(platform)

        ' Adjust text tone using platform profile settings
        Dim adjustedText As String = text

        ' ToneIntensity never changes the text in any branch; it is only recorded in the tone
        ' usage analytics. Neutral and any value outside the enum both go to AdjustToNeutral.
        Select Case profile.Tone
            Case ToneType.Formal
                adjustedText = AdjustToFormal(adjustedText, profile)
            Case ToneType.Playful
                adjustedText = AdjustToPlayful(adjustedText, profile)
            Case ToneType.Casual
                adjustedText = AdjustToCasual(adjustedText, profile)
            Case ToneType.Vibrant
                adjustedText = AdjustToVibrant(adjustedText, profile)
            Case Else
                adjustedText = AdjustToNeutral(adjustedText, profile)
        End Select

        LogInfo("Adjusted text tone for " & platform & ": " & adjustedText)

        Return adjustedText
    End Function

    ' Worker method to adjust text tone to formal
    Private Function AdjustToFormal(text As String, profile As VoiceProfile) As String
        ' Adjust text tone to formal

        ' Simulating formal tone adjustment logic
        Dim adjustedText As String = text

        ' Replace common casual expressions with formal ones
        adjustedText = Regex.Replace(adjustedText, "\b(hey|hi)\b", "Greetings")
        ' The patterns are case-sensitive, so "Hey" or "Cool" is left alone. Example: "hey, this
        ' is cool!" becomes "Greetings, this is excellent." and needs no extra period.
        adjustedText = Regex.Replace(adjustedText, "\b(cool|awesome)\b", "excellent")

        ' Ensure formal punctuation
        adjustedText = adjustedText.Replace("!", ".")

        ' Emphasize keywords by capitalizing them
        For Each keyword In profile.Keywords
            ' String.Replace is ordinal and case-sensitive and matches inside words:
            ' "professionalism" becomes "PROFESSIONALism", while "Professional" is untouched.
            adjustedText = adjustedText.Replace(keyword, keyword.ToUpper)
        Next

        ' End with a single formal period
        adjustedText = adjustedText.Trim()
        ' The text is trimmed first, so trailing spaces do not block the period: "hi there "
        ' becomes "Greetings there.".
        If Not adjustedText.EndsWith(".") Then
            adjustedText &= "."
        End If

        ' Update analytics data for tone usage
        _analyticsData.UpdateToneUsage("Formal", profile.ToneIntensity)

        Return adjustedText
    End Function

    ' Worker method to adjust text tone to playful
    Private Function AdjustToPlayful(text As String, profile As VoiceProfile) As String
        ' Adjust text tone to playful

        ' Simulating playful tone adjustment logic
        Dim adjustedText As String = text

        ' Add playful elements
        adjustedText = Regex.Replace(adjustedText, "\b(hello|hi)\b", "Yo!")
        ' Every period becomes "!!!", including periods inside numbers or links. Example with the
        ' TikTok defaults: "hi team." gives "Yo! team!!! #fun #engaging #trendy". The "!" in "Yo!"
        ' is added before this step and is left alone.
        adjustedText = adjustedText.Replace(".", "!!!")

        ' Add fun hashtags based on profile keywords
        For Each keyword In profile.Keywords
            adjustedText &= " #" & keyword
        Next

        ' Trim surrounding whitespace
        adjustedText = adjustedText.Trim()

        ' Update analytics data for tone usage
        _analyticsData.UpdateToneUsage("Playful", profile.ToneIntensity)

        Return adjustedText
    End Function

    ' Worker method to adjust text tone to casual
    Private Function AdjustToCasual(text As String, profile As VoiceProfile) As String
        ' Adjust text tone to casual

        ' Simulating casual tone adjustment logic
        Dim adjustedText As String = text

        ' Replace formal expressions with casual ones
        adjustedText = Regex.Replace(adjustedText, "\b(formal|professional)\b", "chill")
        ' This also changes longer words, so "pleased" becomes "plsd"; "Please" is untouched.
        adjustedText = adjustedText.Replace("please", "pls")

        ' Use lowercase for keywords to give a relaxed tone
        For Each keyword In profile.Keywords
            ' Replace only finds the keyword in its own casing, so for all-lowercase keywords such
            ' as the Twitter defaults this loop leaves the text unchanged.
            adjustedText = adjustedText.Replace(keyword, keyword.ToLower)
        Next

        adjustedText = adjustedText.Trim()

        ' Update analytics data for tone usage
        _analyticsData.UpdateToneUsage("Casual", profile.ToneIntensity)

        Return adjustedText
    End Function

    ' Worker method to adjust text tone to vibrant
    Private Function AdjustToVibrant(text As String, profile As VoiceProfile) As String
        ' Adjust text tone to vibrant

        ' Simulating vibrant tone adjustment logic
        Dim adjustedText As String = text

        ' Add vibrant elements
        adjustedText = Regex.Replace(adjustedText, "\b(nice|good)\b", "amazing")
        ' Periods are replaced before the keywords are appended, so the keyword markers are not
        ' affected. Example with the Instagram defaults: "Looks nice." gives "Looks amazing✨
        ' *visual* *inspirational*".
        adjustedText = adjustedText.Replace(".", "✨")

        ' Use keywords in assertive style
        For Each keyword In profile.Keywords
            adjustedText &= " *" & keyword & "*"
        Next

        adjustedText = adjustedText.Trim()

        ' Update analytics data for tone usage
        _analyticsData.UpdateToneUsage("Vibrant", profile.ToneIntensity)

        Return adjustedText
    End Function

    ' Worker method to adjust text tone to neutral (e.g., unrecognized tone type)
    Private Function AdjustToNeutral(text As String, profile As VoiceProfile) As String
        ' Adjust text tone to neutral

        ' Simulating neutral tone adjustment logic
        Dim adjustedText As String = text.Trim()

        ' Update analytics data for tone usage
        _analyticsData.UpdateToneUsage("Neutral", profile.ToneIntensity)

        Return adjustedText
    End Function

    ' Worker method to retrieve usage data
    Public Function GenerateAnalyticsSummary() As String
        ' Generate a summary of analytics data

        Dim summary As New List(Of String)
        summary.Add("Analytics Summary - " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
        summary.Add("Total Activities: " & _analyticsData.ActivityCount)
        summary.Add("Total Errors: " & _analyticsData.ErrorCount)

        ' Add tone usage statistics
        For Each toneEntry In _analyticsData.ToneUsage
            ' Example: two Formal runs at intensities 0.8 and 0.6 give Count 2, TotalIntensity 1.4
            ' and "Avg Intensity: 0.70".
            summary.Add($"Tone {toneEntry.Key}: Used {toneEntry.Value.Count} times, Avg Intensity: {toneEntry.Value.AverageIntensity:F2}")
        Next

        ' Format the summary as a single string
        Dim analyticsResult As String = String.Join(Environment.NewLine, summary)
        ' This call raises ActivityCount after it was read, so the summary never counts its own
        ' log entry.
        LogInfo("Generated analytics summary")

        Return analyticsResult
    End Function

    ' Worker method to validate text input
    Private Function ValidateInputText(text As String) As Boolean
        ' Validate the input text for adaptation

        ' Prechecks for null or empty text
        If String.IsNullOrWhiteSpace(text) Then
            ' Whitespace-only text counts as empty here.
            LogInfo("Input text validation failed: Empty or null")
            Return False
        End If

        ' Check for character limits
        If text.Length > 10000 Then
            ' Exactly 10,000 characters still passes.
            LogInfo("Input text validation failed: Exceeds 10,000 characters")
            Return False
        End If

        LogInfo("Input text validated successfully")
        Return True
    End Function


    ' Data Models

    Public Enum ToneType
        Formal
        Playful
        Casual
        Vibrant
        Neutral
    End Enum

    Public Class VoiceProfile
        Public Property Name As String ' Platform name (e.g., "LinkedIn")
        Public Property Tone As ToneType ' Adjustment tone (Formal, Playful)
        ''' <summary>
        ''' The constructor does not check the 0 to 1 range.
        ''' </summary>
        Public Property ToneIntensity As Double ' Intensity of adjustment (0 to 1)
        Public Property Keywords As List(Of String) ' Keywords for emphasis (e.g., "professional")

        ' Constructor for initializing a VoiceProfile
        Public Sub New(name As String, tone As ToneType, intensity As Double, keywords As List(Of String))
            Me.Name = name
            Me.Tone = tone
            Me.ToneIntensity = intensity
            ' The caller's list is stored as is, so later changes to that list show up in the
            ' profile.
            Me.Keywords = keywords
        End Sub
    End Class

    Public Class AnalyticsData
        Public Property ActivityCount As Integer ' Number of successful actions
        Public Property ErrorCount As Integer    ' Number of errors encountered
        Public Property ToneUsage As Dictionary(Of String, ToneMetrics) ' Tone usage statistics

        ' Constructor to initialize analytics data
        Public Sub New()
            ActivityCount = 0
            ErrorCount = 0
            ToneUsage = New Dictionary(Of String, ToneMetrics)()
        End Sub

        ' Increment activity count
        Public Sub IncrementActivityCount(actionMessage As String)
            ActivityCount += 1
        End Sub

        ' Increment error count
        Public Sub IncrementErrorCount(methodName As String, errorMessage As String)
            ErrorCount += 1
        End Sub

        ' Update tone usage data
        Public Sub UpdateToneUsage(toneName As String, intensity As Double)
            If Not ToneUsage.ContainsKey(toneName) Then
                ToneUsage.Add(toneName, New ToneMetrics())
            End If

            ' ToneMetrics is a class, so changing it through the indexer updates the stored entry.
            ToneUsage(toneName).Count += 1
            ToneUsage(toneName).TotalIntensity += intensity
        End Sub
    End Class

    ' Class to store metrics for tone usage
    Public Class ToneMetrics
        Public Property Count As Integer
        Public Property TotalIntensity As Double
        Public ReadOnly Property AverageIntensity As Double
            Get
                ' A tone with no uses reports 0 instead of dividing by zero, which for Double
                ' would give NaN.
                Return If(Count > 0, TotalIntensity / Count, 0)
            End Get
        End Property
    End Class


    ' EventArgs Classes for Notifications

    ' EventArg for updates on tone adjustment operations
    Public Class ToneAdjustmentEventArgs
        Inherits EventArgs
        Public Property Platform As String
        Public Property Text As String

        Public Sub New(platform As String, text As String)
            Me.Platform = platform
            Me.Text = text
        End Sub
    End Class

    ' EventArg for notifying subscribers of configuration loads
    ' and initialization complete
    Public Class ConfigurationLoadEventArgs
        Inherits EventArgs
        Public Property Message As String

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class ErrorEventArgs
        Inherits EventArgs
        Public Property ErrorMessage As String

        Public Sub New(errorMessage As String)
            Me.ErrorMessage = errorMessage
        End Sub
    End Class

End Class
End Namespace
