' Stand-in for ESRI ArcObjects (ESRI.ArcGIS.Geometry), part of ArcGIS, which is not rebuilt here.
' Only the members that CreateSOMLrnFile calls.
Namespace ESRI.ArcGIS.Geometry

    Public Interface IPoint
        Property X As Double
        Property Y As Double
    End Interface

    Public Class Point
        Implements IPoint
        Public Property X As Double Implements IPoint.X
        Public Property Y As Double Implements IPoint.Y
    End Class

    Public Interface IEnvelope
        ReadOnly Property XMin As Double
        ReadOnly Property YMin As Double
    End Interface

    Friend Class Envelope
        Implements IEnvelope
        Public Sub New(vXMin As Double, vYMin As Double)
            XMin = vXMin : YMin = vYMin
        End Sub
        Public ReadOnly Property XMin As Double Implements IEnvelope.XMin
        Public ReadOnly Property YMin As Double Implements IEnvelope.YMin
    End Class

    ''' <summary>ASCII grids carry no spatial reference, so nothing implements this here.</summary>
    Public Interface ISpatialReference
    End Interface

End Namespace
