''' <summary>
''' Opens the ROM and checks that its four areas take their names, layout types, screen counts and
''' cave banks from the format.
''' </summary>
Public Class OpenRomTests
    <Fact>
    Public Sub AreasComeFromTheFormat()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Assert.Equal(4, rom.Areas.Count)
        Assert.Equal("Overworld 1", rom.Areas(0).Name)
        Assert.Equal(ScreenLayoutType.TsaArray, rom.Areas(0).ScreenType)
        Assert.Equal(ScreenLayoutType.TileArray, rom.Areas(1).ScreenType)
        Assert.Equal(128, rom.Areas(2).Screens.Count)
        Assert.True(rom.Areas(3).IsCaveArea)
        ' Bank offsets are a bank number times $4000; the caves' second attribute bank is one past
        ' FirstCaveAttributeBank.
        Assert.Equal(AreaData.FirstCaveLayoutBank * &H4000, rom.Areas(3).LayoutBank1.BaseOffset8000)
        Assert.Equal((AreaData.FirstCaveAttributeBank + 1) * &H4000, rom.Areas(3).AttributeBank2.BaseOffset8000)
        Assert.Equal(16, rom.Areas(3).Screens.Count)
    End Sub
End Class
