Namespace Rp43
''' <summary>
''' One market segment's persona, as PersonaGenerator builds it.
''' </summary>
Public Class Persona
    Public Property Segment As String
    Public Property Name As String
    Public Property AgeRange As String
    Public Property Values As String()
    Public Property PreferredChannels As String()
    Public Property BrandTone As String
    Public Property BrandColor As Color
    Public Property Shape As ShapeKind

    ''' <summary>
    ''' Builds eight "Label: value" lines joined by CRLF. The two arrays are joined with ", ", and
    ''' the colour prints through Color.Name, so Color.Navy gives "Navy" rather than ARGB numbers.
    ''' SavePersona writes this exact text, and MainFormTests expect the saved file to equal the
    ''' text box.
    ''' </summary>
    Public Function GetDescription() As String
        Return String.Join(vbCrLf, {
            "Segment: " & Segment,
            "Persona: " & Name,
            "Age Range: " & AgeRange,
            "Values: " & String.Join(", ", Values),
            "Preferred Channels: " & String.Join(", ", PreferredChannels),
            "Brand Tone: " & BrandTone,
            "Brand Colour: " & BrandColor.Name,
            "Shape: " & Shape.ToString()})
    End Function
End Class
End Namespace
