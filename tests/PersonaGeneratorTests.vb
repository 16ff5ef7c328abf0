''' <summary>
''' Checks PersonaGenerator through its event. Generate captures the event args, which are available
''' as soon as GeneratePersona returns. The pixel theory probes (5,5) for the white background and
''' (175,140), the centre of every shape. It also probes (78,237) near the square's bottom-left
''' corner, filled only by the rectangle, and (78,140) near its left edge, filled by the rectangle
''' and ellipse but outside the pentagon, whose edge there lies near x=84. Determinism is checked on
''' descriptions and on a 7-pixel grid, and an unknown segment must throw.
''' </summary>
Public Class PersonaGeneratorTests
    Private Shared Function Generate(segment As String) As PersonaGeneratedEventArgs
        Dim generator As New PersonaGenerator()
        Dim result As PersonaGeneratedEventArgs = Nothing
        AddHandler generator.PersonaGenerated, Sub(sender, e) result = e
        generator.GeneratePersona(segment)
        Return result
    End Function

    <Theory>
    <InlineData("Luxury Consumers", True, True)>
    <InlineData("Eco-Conscious", False, True)>
    <InlineData("Tech Enthusiasts", False, False)>
    Public Sub VisualIdentityFillsTheShapeInTheBrandColour(segment As String, cornerFilled As Boolean, leftEdgeFilled As Boolean)
        Dim e = Generate(segment)
        Dim picture = DirectCast(e.VisualIdentity, Bitmap)
        Dim brand = e.Persona.BrandColor.ToArgb()
        Assert.Equal(New Size(350, 350), picture.Size)
        Assert.Equal(Color.White.ToArgb(), picture.GetPixel(5, 5).ToArgb())
        Assert.Equal(brand, picture.GetPixel(175, 140).ToArgb())
        Assert.Equal(cornerFilled, picture.GetPixel(78, 237).ToArgb() = brand)
        Assert.Equal(leftEdgeFilled, picture.GetPixel(78, 140).ToArgb() = brand)
    End Sub

    <Fact>
    Public Sub TheSameSegmentGivesTheSamePersona()
        Dim first = Generate("Gen Z")
        Dim second = Generate("Gen Z")
        Assert.Equal(first.Persona.GetDescription(), second.Persona.GetDescription())
        Dim a = DirectCast(first.VisualIdentity, Bitmap), b = DirectCast(second.VisualIdentity, Bitmap)
        For x = 0 To 349 Step 7
            For y = 0 To 349 Step 7
                Assert.Equal(a.GetPixel(x, y), b.GetPixel(x, y))
            Next
        Next
    End Sub

    <Fact>
    Public Sub AnUnknownSegmentIsRefused()
        Assert.Throws(Of ArgumentException)(Sub() Call New PersonaGenerator().GeneratePersona("Retirees"))
    End Sub
End Class
