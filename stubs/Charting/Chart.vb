' Stand-in for the chart types of System.Windows.Forms.DataVisualization, whose Mono build
' throws NotImplementedException when a series or chart area is added. It keeps the series and
' their points for real and draws nothing; only the members that o1WAq calls are here.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace System.Windows.Forms.DataVisualization.Charting
    Public Class Chart
        Inherits Control

        Public ReadOnly Property Series As New Collection(Of Series)()
        Public ReadOnly Property ChartAreas As New Collection(Of ChartArea)()
    End Class

    Public Class ChartArea
    End Class

    Public Class Series
        Public ReadOnly Property Points As New DataPointCollection()
        Public Property BorderWidth As Integer = 1
        Public Property Color As Color = Color.Empty
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        Public Sub AddXY(xValue As Object, yValue As Object)
            Add(New DataPoint With {.XValue = Convert.ToDouble(xValue), .YValues = {Convert.ToDouble(yValue)}})
        End Sub
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double()
    End Class
End Namespace
