Imports System.Reflection

Public Class StartTests
    <Fact>
    Public Sub BuiltInFormatHoldsTheRomNodeWithFourAreas()
        ' The built-in Rom node is a group. Its fourth Area is "Caves", and oPalette stays raw
        ' text such as "$1C393".
        Dim rom As RomSpecNode = Program.RomFormat.GetNode("Rom")
        Assert.True(rom.IsGroup)
        Dim areas As IList(Of RomSpecNode) = rom.GetGroup("Area")
        Assert.Equal(4, areas.Count)
        Assert.Equal("Caves", areas(3).GetString("Name"))
        Assert.Equal("$1C393", areas(0).GetNode("Section").GetString("oPalette"))
    End Sub

    ''' <summary>
    ''' Program.Main reads StartupPath\TsaList.txt before the main form exists. Only valid lines are
    ''' written, so the loader never reaches its MessageBox.
    ''' </summary>
    <Fact>
    Public Sub TsaListFileOverridesTheDefaultBlocks()
        Dim path As String = IO.Path.Combine(Application.StartupPath, "TsaList.txt")
        ' Any existing TsaList.txt is kept so that Finally can put it back; Nothing means delete
        ' the file instead.
        Dim original As String = If(IO.File.Exists(path), IO.File.ReadAllText(path), Nothing)
        Try
            ' Default: block i is tiles i..i+3, wrapping past 255.
            Assert.Equal(New TSA(&H1A, &H1B, &H1C, &H1D), Program.TSAs.GetTsa(&H1A))
            ' Block &HFE wraps: FE, FF, 0, 1.
            Assert.Equal(New TSA(&HFE, &HFF, 0, 1), Program.TSAs.GetTsa(&HFE))

            ' The file uses ";" comment lines, a blank line, a trailing ";" comment, both hex
            ' cases, spaces around the colon, and unspaced digit pairs.
            IO.File.WriteAllText(path, "; blocks" & vbCrLf & vbCrLf &
                                 "1a : 80 9A b0 C1 ; lower-case hex and a comment" & vbCrLf &
                                 "  FE:0102 0304")
            ' LoadTsaList is a Private Shared method of Program, so it is reached through
            ' reflection.
            Dim load As MethodInfo = GetType(Form1).Assembly.GetType("Infedit.Program").GetMethod("LoadTsaList", BindingFlags.NonPublic Or BindingFlags.Static)
            load.Invoke(Nothing, Nothing)

            Assert.Equal(New TSA(&H80, &H9A, &HB0, &HC1), Program.TSAs.GetTsa(&H1A))
            Assert.Equal(New TSA(1, 2, 3, 4), Program.TSAs.GetTsa(&HFE))
            ' Block &H1B is not in the file and keeps its default.
            Assert.Equal(New TSA(&H1B), Program.TSAs.GetTsa(&H1B))
        Finally
            If original Is Nothing Then IO.File.Delete(path) Else IO.File.WriteAllText(path, original)
            ' Program.TSAs is shared by all tests, so both changed blocks are reset to their
            ' defaults.
            Program.TSAs.SetTsa(&H1A, New TSA(CByte(&H1A)))
            Program.TSAs.SetTsa(&HFE, New TSA(CByte(&HFE)))
        End Try
    End Sub
End Class
