Imports Aspose.Obfuscator

Public Class WatermarkTests
    <Watermark("ralviLix")>
    Private Class Marked
    End Class

    <Watermark("first", a:="second")>
    Private Class Renamed
    End Class

    <Fact>
    Public Sub WatermarkCarriesItsName()
        ' The attribute is read back by reflection, and its a field holds the name.
        Assert.Equal("ralviLix", CType(Attribute.GetCustomAttribute(GetType(Marked), GetType(Watermark)), Watermark).a)
        Assert.Equal("second", CType(Attribute.GetCustomAttribute(GetType(Renamed), GetType(Watermark)), Watermark).a)
    End Sub
End Class
