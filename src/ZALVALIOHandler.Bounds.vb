' Declares two private holders nested in the handler: a UTM easting/northing rectangle and a
' surface elevation range, each set by its constructor and read through public fields.
Imports EarthSoft.Common
Imports EarthSoft.EDP
Imports log4net
Imports System.Data.OleDb
Imports System.Data.Odbc

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

    Private Class EastNorthBoundingBoxUTM

        Public east_min As Double
        Public east_max As Double
        Public north_min As Double
        Public north_max As Double

        ''' <summary>
        ''' Values are stored as given, in the order east min, east max, north min, north max.
        ''' </summary>
        Sub New(ByVal EastMin As Double, ByVal EastMax As Double,
             ByVal NorthMin As Double, ByVal NorthMax As Double)

            east_min = EastMin
            east_max = EastMax
            north_min = NorthMin
            north_max = NorthMax

        End Sub

    End Class

    Private Class surfElevLimits

        Public surf_Elev_min As Double
        Public surf_Elev_max As Double

        ''' <summary>
        ''' Stored without checks, so pass the minimum elevation first.
        ''' </summary>
        Sub New(ByVal surfElevMin As Double, ByVal surfElevMax As Double)

            surf_Elev_min = surfElevMin
            surf_Elev_max = surfElevMax

        End Sub

    End Class
End Class
