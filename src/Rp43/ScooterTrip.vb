Namespace Rp43
''' <summary>
''' Representa un viaje realizado por un scooter eléctrico.
''' </summary>
Public Class ScooterTrip
    ''' <summary>
    ''' Identificador único del scooter.
    ''' </summary>
    <o1WAq.m8KLx>
    Public Property ScooterID As String

    ''' <summary>
    ''' Fecha y hora de inicio del viaje.
    ''' </summary>
    Public Property StartTime As DateTime

    ''' <summary>
    ''' Fecha y hora de finalización del viaje.
    ''' </summary>
    Public Property EndTime As DateTime

    ''' <summary>
    ''' Ubicación de inicio del viaje.
    ''' </summary>
    <o1WAq.m8KLx>
    Public Property StartLocation As String

    ''' <summary>
    ''' Ubicación de finalización del viaje.
    ''' </summary>
    <o1WAq.m8KLx>
    Public Property EndLocation As String

    ''' <summary>
    ''' Distancia recorrida en este viaje (en kilómetros).
    ''' </summary>
    Public Property DistanceKM As Single

    Friend Shared Function IsObjectAssigned() As Boolean
        Dim value As Object = Nothing
        Return value IsNot Nothing
    End Function

    Friend Shared Sub FillSquares()
        ' The upper bound 999 gives 1000 elements, indices 0 through 999, matching the loop range.
        Dim squares As Integer() = New Integer(999) {}
        For index As Integer = 0 To 999
            ' The largest entry is 999 * 999 = 998001, far below Integer.MaxValue, so this
            ' multiplication cannot overflow.
            squares(index) = index * index
        Next
    End Sub
End Class
End Namespace
