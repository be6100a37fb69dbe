''' <summary>
''' Pairs a latitude and a longitude as two Double fields, with no range checks.
''' </summary>
Public Structure GeoGraphicLocation
    Public Latitude As Double
    Public Longitude As Double

End Structure
