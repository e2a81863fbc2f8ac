Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class MapTests
    ''' <summary>The colours of a screen's top 256x176 pixels, read through the bitmap's palette.</summary>
    Private Shared Function Colours(ByVal image As Bitmap) As Integer()
        Dim data As BitmapData = image.LockBits(New Rectangle(0, 0, 256, 176), ImageLockMode.ReadOnly, PixelFormat.Format8bppIndexed)
        Dim indices(data.Stride * 176 - 1) As Byte
        Marshal.Copy(data.Scan0, indices, 0, indices.Length)
        image.UnlockBits(data)
        Dim entries As Color() = image.Palette.Entries
        Dim result(256 * 176 - 1) As Integer
        For y As Integer = 0 To 175
            For x As Integer = 0 To 255
                result(y * 256 + x) = entries(indices(y * data.Stride + x)).ToArgb()
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Runs the queued work one item at a time and returns the screen index of each reported
    ''' location, failing when a reported image differs from the world view's image of that screen.
    ''' </summary>
    Private Shared Function RunQueue(ByVal gen As MapGenerator, ByVal world As ZeldaWorldView) As List(Of Integer)
        Dim reported As New List(Of Integer)
        Dim views As Dictionary(Of Integer, ZeldaScreenView) = world.Screens.AllLoadedViews.Cast(Of ZeldaScreenView)().ToDictionary(Function(v) v.ScreenID)
        Dim check As EventHandler =
            Sub(sender, e)
                Dim index As Integer = gen.RenderedScreen.X + gen.RenderedScreen.Y * 16
                reported.Add(index)
                Assert.Equal(Colours(views(index).GetScreenImage()), Colours(gen.RenderedImage))
            End Sub
        AddHandler gen.ScreenRendered, check
        Try
            ' Both kinds of request make 256 steps: one per cell of the 16x16 map.
            For i As Integer = 1 To 256
                gen.ProcessOneItem()
            Next
        Finally
            RemoveHandler gen.ScreenRendered, check
            gen.ClearQueue()
        End Try
        Return reported
    End Function

    <Fact>
    Public Sub GeneratorRendersEachScreenOfTheAreaInItsCell()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim gen As New MapGenerator()
        gen.Rom = rom
        gen.Area = rom.Areas(3)
        gen.DrawMapSection(New Rectangle(0, 0, 4096, 2816), MapScale.Quarter)
        Dim reported As List(Of Integer) = RunQueue(gen, Sample.OpenWorld(rom, 3))
        ' The caves have 16 screens; cells past them never show up as rendered.
        Assert.Equal(Enumerable.Range(0, 16), reported.Distinct().OrderBy(Function(i) i))
        Assert.Equal(MapScale.Quarter, gen.RenderedScale)
        Assert.True(Colours(gen.RenderedImage).Distinct().Count() > 1)

        gen.Area = rom.Areas(0)
        gen.DrawWholeMap(MapScale.Half)
        reported = RunQueue(gen, Sample.OpenWorld(rom, 0))
        Assert.Equal(Enumerable.Range(0, 128), reported.Distinct().OrderBy(Function(i) i))
    End Sub

    ''' <summary>frmMap reads the ROM and area from Program's main form, set here for the test.</summary>
    <Fact>
    Public Sub MapWindowSizesItsViewToTheScale()
        Dim mainForm As Reflection.FieldInfo = GetType(Form1).Assembly.GetType("Infedit.Program").GetField("_MainForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim rom As ZeldaRom = Sample.OpenRom()
        Using form As New Form1()
            form.worldEditor.AreaData = rom.Areas(3)
            mainForm.SetValue(Nothing, form)
            Try
                Using map As New frmMap()
                    Dim view As Control = map.ScrollPanel.Controls.OfType(Of MapWnd)().Single()
                    Assert.Equal(New Size(4096, 2816), view.Size)
                    map.SetMapScale(MapScale.Quarter, Drawing2D.InterpolationMode.HighQualityBilinear)
                    Assert.Equal(New Size(1024, 704), view.Size)
                    map.SetMapScale(MapScale.Sixteenth, Drawing2D.InterpolationMode.NearestNeighbor)
                    Assert.Equal(New Size(256, 176), view.Size)
                End Using
            Finally
                mainForm.SetValue(Nothing, Nothing)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub LegendWindowShowsTheLegend()
        Using legend As New frmLegend()
            CallMember(legend, "OnLoad", EventArgs.Empty)
            Dim text As String = legend.RichTextBox1.Text
            Assert.Contains("Solid outline - Start", text)
            Assert.Contains("Underlined - Accessible with push item", text)
            Assert.Contains("Dimmed same symbol - push block/dive/burn", text)
        End Using
    End Sub
End Class
