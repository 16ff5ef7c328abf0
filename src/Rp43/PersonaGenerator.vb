Imports System.IO

Namespace Rp43
''' <summary>
''' Builds the persona of one of the five market segments, draws its visual identity and keeps
''' the last one for SavePersona.
''' </summary>
Public Class PersonaGenerator
    ''' <summary>
    ''' Raised synchronously from GeneratePersona on the calling thread, once per successful call,
    ''' so a handler has run before GeneratePersona returns.
    ''' </summary>
    Public Event PersonaGenerated As EventHandler(Of PersonaGeneratedEventArgs)

    ''' <summary>
    ''' Holds the last persona built. It stays Nothing until the first successful GeneratePersona,
    ''' and SavePersona reads it.
    ''' </summary>
    Private currentPersona As Persona

    Public Sub GeneratePersona(segment As String)
        ' The field is set before the event is raised, so a handler that calls SavePersona saves
        ' the new persona. If CreatePersona throws for an unknown segment, the previous persona
        ' stays in place and no event is raised.
        currentPersona = CreatePersona(segment)
        ' A fresh bitmap is drawn for every call and passed only to the handlers. The generator
        ' keeps no reference to it, so whoever receives it decides when to dispose it.
        RaiseEvent PersonaGenerated(Me, New PersonaGeneratedEventArgs With {
            .Persona = currentPersona,
            .VisualIdentity = DrawVisualIdentity(currentPersona)})
    End Sub

    ''' <summary>
    ''' Writes the current persona to "{segment} Persona.txt" in the working directory.
    ''' </summary>
    Public Sub SavePersona()
        ' Without this guard, the next line would dereference Nothing. The message is what the
        ' form shows after "Error saving persona: ".
        If currentPersona Is Nothing Then
            Throw New InvalidOperationException("No persona has been generated yet.")
        End If
        ' The relative name resolves against the process working directory, and the segment is
        ' used as it stands, so "Gen Z" gives "Gen Z Persona.txt". WriteAllText replaces any
        ' existing file of that name.
        File.WriteAllText(currentPersona.Segment & " Persona.txt", currentPersona.GetDescription())
    End Sub

    ''' <summary>
    ''' Only the five segment strings below are accepted. Any other value, including Nothing,
    ''' reaches Case Else and throws ArgumentException. Each call builds new arrays, so two personas
    ''' never share their Values or PreferredChannels.
    ''' </summary>
    Private Shared Function CreatePersona(segment As String) As Persona
        Select Case segment
            Case "Tech Enthusiasts"
                Return New Persona With {.Segment = segment, .Name = "Alex the Early Adopter", .AgeRange = "22-40",
                    .Values = {"Innovation", "Performance", "Being first"},
                    .PreferredChannels = {"Reddit", "YouTube", "Tech blogs"},
                    .BrandTone = "Smart and precise", .BrandColor = Color.DodgerBlue, .Shape = ShapeKind.Polygon}
            Case "Luxury Consumers"
                Return New Persona With {.Segment = segment, .Name = "Victoria the Connoisseur", .AgeRange = "35-60",
                    .Values = {"Exclusivity", "Craftsmanship", "Status"},
                    .PreferredChannels = {"Instagram", "Print magazines", "Private events"},
                    .BrandTone = "Refined and understated", .BrandColor = Color.Goldenrod, .Shape = ShapeKind.Rectangle}
            Case "Eco-Conscious"
                Return New Persona With {.Segment = segment, .Name = "River the Sustainer", .AgeRange = "25-45",
                    .Values = {"Sustainability", "Transparency", "Community"},
                    .PreferredChannels = {"Instagram", "Podcasts", "Newsletters"},
                    .BrandTone = "Honest and hopeful", .BrandColor = Color.ForestGreen, .Shape = ShapeKind.Ellipse}
            Case "Gen Z"
                Return New Persona With {.Segment = segment, .Name = "Zoe the Trendsetter", .AgeRange = "16-26",
                    .Values = {"Authenticity", "Self-expression", "Social causes"},
                    .PreferredChannels = {"TikTok", "Instagram", "Discord"},
                    .BrandTone = "Playful and real", .BrandColor = Color.MediumOrchid, .Shape = ShapeKind.Ellipse}
            Case "Professionals"
                Return New Persona With {.Segment = segment, .Name = "Morgan the Achiever", .AgeRange = "28-55",
                    .Values = {"Efficiency", "Reliability", "Career growth"},
                    .PreferredChannels = {"LinkedIn", "Email", "Industry webinars"},
                    .BrandTone = "Confident and clear", .BrandColor = Color.Navy, .Shape = ShapeKind.Rectangle}
            Case Else
                Throw New ArgumentException($"Unknown market segment: {segment}")
        End Select
    End Function

    ''' <summary>
    ''' White 350x350 picture with the persona's shape in its colour and its name below.
    ''' </summary>
    Private Shared Function DrawVisualIdentity(persona As Persona) As Image
        ' 350x350 matches the form's picture box. A new Bitmap starts fully transparent, which is
        ' why the graphics are cleared to white first.
        Dim bmp As New Bitmap(350, 350)
        Using g = Graphics.FromImage(bmp), brush As New SolidBrush(persona.BrandColor), font As New Font("Arial", 12),
              format As New StringFormat With {.Alignment = StringAlignment.Center}
            g.Clear(Color.White)
            ' A 200x200 square from (75,40) to (275,240). Its centre x of 175 is half of 350, so
            ' every shape is centred horizontally.
            Dim bounds As New Rectangle(75, 40, 200, 200)
            Select Case persona.Shape
                Case ShapeKind.Rectangle
                    g.FillRectangle(brush, bounds)
                Case ShapeKind.Ellipse
                    g.FillEllipse(brush, bounds)
                Case ShapeKind.Polygon
                    ' A pentagon inside the same square: the apex is at top centre (175,40), it
                    ' touches both sides at y=110, and its base runs from x=115 to 235 on y=240.
                    ' The square's corners and most of its side edges stay white, which the pixel
                    ' tests rely on.
                    g.FillPolygon(brush, {New Point(175, 40), New Point(275, 110), New Point(235, 240),
                        New Point(115, 240), New Point(75, 110)})
            End Select
            ' The name is centred in a 40-pixel band starting at y=270, below the shape's bottom
            ' edge at y=240.
            g.DrawString(persona.Name, font, Brushes.Black, New RectangleF(0, 270, 350, 40), format)
        End Using
        ' Only the Graphics, brush, font and format are disposed by Using. The bitmap itself is
        ' returned intact.
        Return bmp
    End Function
End Class
End Namespace
