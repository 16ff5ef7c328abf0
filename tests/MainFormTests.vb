''' <summary>
''' Drives MainForm through its controls as a user would. Each test gets a newly shown form, which
''' Dispose closes. Find returns the single control of a type directly in form.Controls, so the
''' tests rely on exactly one combo box, text box, picture box and label at the top level. Click
''' picks a button by its caption, and PerformClick runs its handler before returning. Failures
''' surface as status-label text rather than exceptions, as the save-before-generate case shows, and
''' the saved file lands in the working directory and is deleted afterwards.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    Private ReadOnly form As New MainForm()

    Public Sub New()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    Private Function Find(Of T As Control)() As T
        Return form.Controls.OfType(Of T)().Single()
    End Function

    Private Sub Click(text As String)
        form.Controls.OfType(Of Button)().Single(Function(b) b.Text = text).PerformClick()
    End Sub

    Private ReadOnly Property Status As String
        Get
            Return Find(Of Label)().Text
        End Get
    End Property

    <Fact>
    Public Sub StartOpensTheWindowReady()
        Assert.Equal("Brand Persona Generator", form.Text)
        Assert.Equal({"Generate Persona", "Save Persona", "Clear"}, form.Controls.OfType(Of Button)().Select(Function(b) b.Text).ToArray())
        Dim segments = Find(Of ComboBox)()
        Assert.Equal({"Tech Enthusiasts", "Luxury Consumers", "Eco-Conscious", "Gen Z", "Professionals"}, segments.Items.Cast(Of String)().ToArray())
        Assert.Equal("Tech Enthusiasts", segments.SelectedItem)
        Assert.Equal("", Find(Of TextBox)().Text)
        Assert.Null(Find(Of PictureBox)().Image)
        Assert.Equal("Ready", Status)
    End Sub

    <Fact>
    Public Sub GenerateShowsTheSelectedSegmentsPersona()
        Find(Of ComboBox)().SelectedItem = "Gen Z"
        Click("Generate Persona")
        Assert.StartsWith("Segment: Gen Z" & vbCrLf, Find(Of TextBox)().Text)
        Assert.NotNull(Find(Of PictureBox)().Image)
        Assert.Equal("Persona generated successfully.", Status)
    End Sub

    <Fact>
    Public Sub GenerateWithoutASegmentAsksForOne()
        Find(Of ComboBox)().SelectedIndex = -1
        Click("Generate Persona")
        Assert.Equal("Please select a market segment.", Status)
        Assert.Equal("", Find(Of TextBox)().Text)
    End Sub

    <Fact>
    Public Sub SaveWritesTheGeneratedPersonaAndFailsBeforeIt()
        Click("Save Persona")
        Assert.Equal("Error saving persona: No persona has been generated yet.", Status)

        Find(Of ComboBox)().SelectedItem = "Professionals"
        Click("Generate Persona")
        Click("Save Persona")
        Assert.Equal("Persona saved successfully.", Status)
        Assert.Equal(Find(Of TextBox)().Text, File.ReadAllText("Professionals Persona.txt"))
        File.Delete("Professionals Persona.txt")
    End Sub

    <Fact>
    Public Sub ClearEmptiesOutputAndPicture()
        Click("Generate Persona")
        Click("Clear")
        Assert.Equal("", Find(Of TextBox)().Text)
        Assert.Null(Find(Of PictureBox)().Image)
        Assert.Equal("Cleared.", Status)
    End Sub
End Class
