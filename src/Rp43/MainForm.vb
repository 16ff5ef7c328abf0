' Builds a window in code where the user picks a market segment, generates a brand persona for it,
' saves it or clears the display. The form owns one PersonaGenerator, and button clicks call into
' it. Generated results come back only through its PersonaGenerated event, whose handler fills the
' text box and picture box. Errors from generating or saving appear in the status label rather
' than propagating.
Namespace Rp43
Partial Class MainForm

    ''' <summary>
    ''' Created once in the constructor; Save passes it nothing, so saving depends on what the
    ''' generator itself holds.
    ''' </summary>
    Private generator As PersonaGenerator

    Public Sub New()
        InitializeComponent()
        InitializeControls()
        generator = New PersonaGenerator()
        ' This subscription is the only route from the generator to the controls, so without it
        ' Generate shows no result.
        AddHandler generator.PersonaGenerated, AddressOf Generator_PersonaGenerated
    End Sub

    Private Sub InitializeControls()
        Me.Size = New Size(800, 600)
        Me.Text = "Brand Persona Generator"

        ' Generate Button
        btnGenerate = New Button()
        btnGenerate.Text = "Generate Persona"
        btnGenerate.Location = New Point(20, 20)
        btnGenerate.Size = New Size(120, 30)

        ' Save Button
        btnSave = New Button()
        btnSave.Text = "Save Persona"
        btnSave.Location = New Point(150, 20)
        btnSave.Size = New Size(120, 30)

        ' Clear Button
		btnClear = New Button()
		btnClear.Text = "Clear"
		btnClear.Location = New Point(280, 20)
		btnClear.Size = New Size(120, 30)

        ' Market Segment ComboBox
		cmbMarketSegment = New ComboBox()
		cmbMarketSegment.Location = New Point(20, 60)
		cmbMarketSegment.Size = New Size(200, 25)
		cmbMarketSegment.Items.AddRange(New Object() {"Tech Enthusiasts", "Luxury Consumers", "Eco-Conscious", "Gen Z", "Professionals"})
		' Preselecting the first entry means the empty-selection check in the Generate handler
		' rarely fires.
		cmbMarketSegment.SelectedIndex = 0

        ' Output TextBox
		txtOutput = New TextBox()
		txtOutput.Multiline = True
		txtOutput.ScrollBars = ScrollBars.Vertical
		txtOutput.Location = New Point(20, 100)
		txtOutput.Size = New Size(350, 400)
		txtOutput.ReadOnly = True

        ' Visual Identity PictureBox
		picVisualIdentity = New PictureBox()
		picVisualIdentity.Location = New Point(400, 100)
		picVisualIdentity.Size = New Size(350, 350)
        picVisualIdentity.BorderStyle = BorderStyle.FixedSingle

        ' Status Label
		lblStatus = New Label()
		lblStatus.Location = New Point(20, 510)
		lblStatus.Size = New Size(730, 30)
		lblStatus.Text = "Ready"

		Me.Controls.AddRange(New Control() {btnGenerate, btnSave, btnClear, cmbMarketSegment, txtOutput, picVisualIdentity, lblStatus})
    End Sub

    Private Sub btnGenerate_Click(sender As Object, e As EventArgs) Handles btnGenerate.Click
		Try
			Dim selectedSegment As String = cmbMarketSegment.SelectedItem?.ToString()
			If String.IsNullOrEmpty(selectedSegment) Then
				lblStatus.Text = "Please select a market segment."
				Return
			End If

			generator.GeneratePersona(selectedSegment)
		Catch ex As Exception
			lblStatus.Text = $"Error: {ex.Message}"
		End Try
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
		Try
			' Any exception from saving leaves its message in the status label.
			generator.SavePersona()
			lblStatus.Text = "Persona saved successfully."
		Catch ex As Exception
			lblStatus.Text = $"Error saving persona: {ex.Message}"
		End Try
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
		' Only the form's controls are reset; the generator is not told.
		txtOutput.Clear()
		picVisualIdentity.Image = Nothing
        lblStatus.Text = "Cleared."
    End Sub

    Private Sub Generator_PersonaGenerated(sender As Object, e As PersonaGeneratedEventArgs)
		' Overwrites instead of appending, so each new persona replaces the previous text and
		' image.
		txtOutput.Text = e.Persona.GetDescription()
        picVisualIdentity.Image = e.VisualIdentity
        lblStatus.Text = "Persona generated successfully."
    End Sub
End Class
End Namespace
