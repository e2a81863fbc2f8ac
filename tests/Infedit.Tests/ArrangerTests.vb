''' <summary>
''' Exercises the tile arranger through its manager. One test adds an arranger to Form1's tab panel,
''' paints and grabs a 2x2 block, and checks the exported bytes and the world editor's clipboard.
''' The other saves, reloads and removes arranger files beside the executable, starting from an
''' unnumbered legacy file that it moves aside and restores. Layout exports an arranger into memory
''' so both tests can compare its bytes.
''' </summary>
Public Class ArrangerTests
    Private Shared Function Layout(ByVal arranger As TileArranger) As Byte()
        Using stream As New IO.MemoryStream()
            arranger.ExportLayout(stream)
            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>Byte offset of cell (x, y)'s tile in an exported layout; its palette follows.</summary>
    Private Shared Function Cell(ByVal x As Integer, ByVal y As Integer) As Integer
        ' Cells are row-major, 32 to a row, two bytes each (tile, then palette), so the 2048-byte
        ' export holds 32x32 cells; cell (2, 4) starts at (4 * 32 + 2) * 2 = 260.
        Return (y * 32 + x) * 2
    End Function

    <Fact>
    Public Sub FormAddsPaintsAndGrabsBlocks()
        Using form As New Form1()
            ' The manager is reached by calling the Arrangers property's getter by name.
            Dim manager As ArrangerManager = CType(CallMember(form, "get_Arrangers"), ArrangerManager)
            Dim arranger As TileArranger = manager.AddNewArranger()
            Assert.Equal(2, form.TilePanel.TabPages.Count)
            Assert.Same(arranger, form.TilePanel.TabPages(1).Controls(0))
            Assert.Equal("[F6] #0", form.TilePanel.TabPages(1).Text)

            ' Left click at (20, 40) paints the 2x2 cell at tiles (2, 4): tile1 top-left, tile2 below.
            manager.SelectedBlock = New TSA(&H11, &H22, &H33, &H44)
            manager.SelectedPalette = 2
            ' Clicks snap to 16-pixel blocks: 20 \ 16 = 1 and 40 \ 16 = 2, so block (1, 2) covers
            ' tiles (2, 4) to (3, 5), and each of its cells takes palette 2.
            CallMember(arranger, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 20, 40, 0))
            Dim bytes As Byte() = Layout(arranger)
            Assert.Equal(2048, bytes.Length)
            ' The block's first and third tiles form the top row, its second and fourth the row
            ' below.
            Assert.Equal(New Byte() {&H11, 2, &H33, 2}, bytes.Skip(Cell(2, 4)).Take(4).ToArray())
            Assert.Equal(New Byte() {&H22, 2, &H44, 2}, bytes.Skip(Cell(2, 5)).Take(4).ToArray())
            Assert.Equal(New Byte() {0, 0}, bytes.Skip(Cell(4, 4)).Take(2).ToArray())

            ' Right click grabs the block, and Form1 makes it the world editor's clipboard.
            manager.SelectedBlock = New TSA(0)
            ' Clearing the selection first means the last assertion can only pass if the grab
            ' restored the block.
            manager.SelectedPalette = 0
            ' (31, 47) still falls in block (1, 2), so the grab reads back what the left click
            ' painted.
            CallMember(arranger, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 31, 47, 0))
            Assert.Equal(New TSA(&H11, &H22, &H33, &H44), form.worldEditor.TsaClipboard)
            Assert.Equal(2, form.worldEditor.SelectedPalette)
            Assert.Equal(New TSA(&H11, &H22, &H33, &H44), manager.SelectedBlock)
        End Using
    End Sub

    ''' <summary>
    ''' The arranger files sit next to the executable (the tests' folder), so every Arranger*.bin
    ''' there is moved aside first and put back afterwards.
    ''' </summary>
    <Fact>
    Public Sub FilesAreSavedLoadedRemovedAndTheLegacyFileTakenOver()
        Dim folder As String = IO.Path.GetDirectoryName(Application.ExecutablePath)
        Dim backup As String = IO.Path.Combine(IO.Path.GetTempPath(), "ArrangerBackup" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(backup)
        For Each file As String In IO.Directory.GetFiles(folder, "Arranger*.bin")
            IO.File.Move(file, IO.Path.Combine(backup, IO.Path.GetFileName(file)))
        Next
        Dim file0 As String = IO.Path.Combine(folder, "Arranger0.bin")
        Dim file1 As String = IO.Path.Combine(folder, "Arranger1.bin")
        Try
            ' The legacy layout is filled with (k * 7) And &HFF rather than zeros, so a load that
            ' dropped or shifted bytes would not compare equal.
            Dim legacy(2047) As Byte
            For k As Integer = 0 To 2047 : legacy(k) = CByte((k * 7) And &HFF) : Next
            IO.File.WriteAllBytes(IO.Path.Combine(folder, "Arranger.bin"), legacy)

            Using host As New TabControl()
                Dim manager As New ArrangerManager()
                manager.SiteArrangers(host)
                ' Loading takes Arranger.bin over as the one arranger and deletes it.
                Assert.Equal(1, manager.LoadArrangerFiles())
                Assert.False(IO.File.Exists(IO.Path.Combine(folder, "Arranger.bin")))
                Assert.Equal(legacy, Layout(CType(host.TabPages(0).Controls(0), TileArranger)))

                manager.AddNewArranger()
                ' Save writes one numbered file per arranger: the legacy bytes go to
                ' Arranger0.bin, and the unpainted new arranger gives 2048 zeros.
                Assert.Equal(2, manager.SaveArrangerFiles())
                Assert.Equal(legacy, IO.File.ReadAllBytes(file0))
                Assert.Equal(New Byte(2047) {}, IO.File.ReadAllBytes(file1))

                Using host2 As New TabControl()
                    Dim reopened As New ArrangerManager()
                    reopened.SiteArrangers(host2)
                    Assert.Equal(2, reopened.LoadArrangerFiles())
                    Assert.Equal(legacy, Layout(CType(host2.TabPages(0).Controls(0), TileArranger)))
                End Using

                ' Removing any arranger deletes the highest-numbered file.
                manager.RemoveArranger(0, True)
                Assert.Equal(1, manager.ArrangerCount)
                Assert.Equal(1, host.TabPages.Count)
                Assert.True(IO.File.Exists(file0))
                Assert.False(IO.File.Exists(file1))
            End Using
        Finally
            ' Cleanup deletes the test's arranger files, then moves the saved ones back, so the
            ' folder is restored even when an assertion fails.
            For Each file As String In IO.Directory.GetFiles(folder, "Arranger*.bin")
                IO.File.Delete(file)
            Next
            For Each file As String In IO.Directory.GetFiles(backup)
                IO.File.Move(file, IO.Path.Combine(folder, IO.Path.GetFileName(file)))
            Next
            IO.Directory.Delete(backup)
        End Try
    End Sub
End Class
