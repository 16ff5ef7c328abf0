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
End Class
End Namespace
