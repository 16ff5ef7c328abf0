Namespace Rp43
Public Class PersonaGeneratedEventArgs
    Inherits EventArgs

    Public Property Persona As Persona
    ''' <summary>
    ''' A 350x350 picture, the size of the form's picture box.
    ''' </summary>
    Public Property VisualIdentity As Image
End Class
End Namespace
