' Stand-in for ESRI ArcObjects (ESRI.ArcGIS.ADF), part of ArcGIS, which is not rebuilt here.
' There is no COM in this stand-in, so there is nothing to release.
Namespace ESRI.ArcGIS.ADF

    Public Class ComReleaser
        Public Shared Sub ReleaseCOMObject(o As Object)
        End Sub
    End Class

End Namespace
