' Names three shape categories as a single enum type.
Namespace Rp43
    Public Enum ShapeKind
        ''' <summary>
        ''' Implicit values count from zero: Rectangle 0, Ellipse 1, Polygon 2.
        ''' </summary>
        [Rectangle]
        [Ellipse]
        [Polygon]
    End Enum
End Namespace
