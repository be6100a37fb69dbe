''' <summary>
''' Checks that the distance between two zip codes on file is the same whether asked for by zip
''' strings or by Location objects holding those zips, to two decimals, and that an unknown zip
''' yields a default GeoGraphicLocation.
''' </summary>
Public Class DistanceTests
    Inherits TestDb

    <Fact>
    Public Sub DistanceBetweenZipsOnFileAndTheirLocations()
        Exec("insert into zip_code values (?, ?, ?), (?, ?, ?)", "55401", 44.98, -93.27, "60601", 41.88, -87.62)
        Dim miles As Double = Distance.GetDistance("55401", "60601")
        Assert.Equal(355.15, miles, 2)
        Dim minneapolis As New Location(0)
        minneapolis.ZipCode = "55401"
        Dim chicago As New Location(0)
        chicago.ZipCode = "60601"
        Assert.Equal(miles, Distance.GetDistance(minneapolis, chicago))
        Assert.Equal(New GeoGraphicLocation, Data.GetGeoGraphicLocation("99999"))
    End Sub
End Class
