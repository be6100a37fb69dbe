' Computes the great-circle distance in miles between two points, each given as coordinates, a
' Location or a zip code. Each public overload resolves its inputs to GeoGraphicLocation values
' through Data and ends in GetDistanceMiles.
Option Explicit On 
Public Class Distance

    Private Shared Function GetDistanceMiles(ByVal lat1 As Double, ByVal lon1 As Double, ByVal lat2 As Double, ByVal lon2 As Double) As Double
        Dim dist As Double
        Dim theta As Double = lon1 - lon2
        dist = Math.Sin(DegreesToRadians(lat1)) * Math.Sin(DegreesToRadians(lat2)) + Math.Cos(DegreesToRadians(lat1)) * Math.Cos(DegreesToRadians(lat2)) * Math.Cos(DegreesToRadians(theta))
        ' Rounding can push the cosine slightly above 1 for identical or very close points, and
        ' Math.Acos would then return NaN; clamping makes such points come out as 0 miles.
        If dist > 1 Then
            dist = 1
        End If
        dist = Math.Acos(dist)
        dist = RadiansToDegrees(dist)
        ' The angle in degrees times 60 gives minutes of arc, each about one nautical mile, and
        ' 1.1515 converts nautical to statute miles, so 1 degree gives about 69.09 miles.
        dist = dist * 60 * 1.1515
        Return dist
    End Function
    Private Shared Function DegreesToRadians(ByVal deg As Double) As Double
        Return deg * Math.PI / 180
    End Function
    Private Shared Function RadiansToDegrees(ByVal rad As Double) As Double
        Return rad / Math.PI * 180
    End Function
    Public Shared Function GetDistance(ByVal loc As Location, ByVal zip As String) As Double
        Return GetDistance(Data.GetGeoGraphicLocation(loc), Data.GetGeoGraphicLocation(zip))
    End Function
    Public Shared Function GetDistance(ByVal loc1 As Location, ByVal loc2 As Location) As Double
        Return GetDistance(Data.GetGeoGraphicLocation(loc1), Data.GetGeoGraphicLocation(loc2))
    End Function
    Public Shared Function GetDistance(ByVal geo1 As GeoGraphicLocation, ByVal geo2 As GeoGraphicLocation) As Double
        Return GetDistanceMiles(geo1.Latitude, geo1.Longitude, geo2.Latitude, geo2.Longitude)
    End Function
    Public Shared Function GetDistance(ByVal zip1 As String, ByVal zip2 As String) As Double
        Return GetDistance(Data.GetGeoGraphicLocation(zip1), Data.GetGeoGraphicLocation(zip2))
    End Function
End Class
