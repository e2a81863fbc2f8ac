' Manages a set of TileArranger controls, each hosted on its own TabPage inside a host TabControl,
' and saves each arranger's layout to a numbered file beside the executable. SiteArrangers must
' run before any arranger is added. The Arrangers list and the OwningTabs map are kept in step by
' AddArranger and RemoveArranger, and list position doubles as file index. The selected block and
' palette are stored here and pushed to every arranger. When any arranger raises TsaGrabbed, its
' selection is copied to all the others and the event is raised again from this manager.
Imports Romulus

Public Class ArrangerManager

    Private HostControl As TabControl
    ''' <summary>
    ''' Element i is loaded from and saved to Arranger{i}.bin, so list order is file order.
    ''' </summary>
    Private Arrangers As New List(Of TileArranger)
    ''' <summary>
    ''' Holds the TabPage created for each arranger, so RemoveArranger can find the page of any
    ''' listed arranger.
    ''' </summary>
    Private OwningTabs As New Dictionary(Of TileArranger, TabPage)
    Public Event ArrangerSited As EventHandler(Of ArrangerSitedEventArgs)
    Public Event ArrangerUnsiting As EventHandler(Of ArrangerSitedEventArgs)
    Public Event ArrangerUnsited As EventHandler(Of ArrangerSitedEventArgs)
    Public Event TsaGrabbed As EventHandler

    ''' <summary>
    ''' Only stores the host and creates no tabs; AddArranger throws until this has been called.
    ''' </summary>
    Public Sub SiteArrangers(ByVal host As TabControl)
        HostControl = host
    End Sub

    ''' <summary>
    ''' Opens Arranger0.bin, Arranger1.bin and so on in turn, stopping at the first index that
    ''' cannot be opened, so a gap hides every later file. Returns -1 when even index 0 is
    ''' unavailable; otherwise returns the whole arranger count, which includes arrangers added
    ''' earlier.
    ''' </summary>
    Public Function LoadArrangerFiles() As Integer
        Dim Filestream As IO.Stream
        Dim i As Integer = 0

        Filestream = GetArrangerFileForReading(i)
        If Filestream Is Nothing Then Return -1

        While Not Filestream Is Nothing
            AddArranger(Filestream)
            Filestream.Dispose()
            i += 1
            Filestream = GetArrangerFileForReading(i)
        End While

        Return ArrangerCount

    End Function

    ''' <summary>
    ''' Writes each arranger to the file matching its list position. A file that cannot be opened
    ''' does not stop the rest; the result is -1 if any failed, otherwise the number of arrangers.
    ''' </summary>
    Public Function SaveArrangerFiles() As Integer
        Dim Filestream As IO.Stream
        Dim anyFailed As Boolean = False

        For i As Integer = 0 To Arrangers.Count - 1
            Filestream = GetArrangerFileForWriting(i)
            If Filestream Is Nothing Then
                anyFailed = True
            Else
                Call Arrangers(i).ExportLayout(Filestream)
                Filestream.Dispose()
            End If
        Next

        If anyFailed Then Return -1
        Return Arrangers.Count

    End Function

    Public Function IndexOf(ByVal Arranger As TileArranger) As Integer
        Return Arrangers.IndexOf(Arranger)
    End Function

    ''' <summary>
    ''' Builds a 256x256 arranger seeded with the current shared block and palette, puts it on a new
    ''' tab, and imports a layout only when a stream is given, so Nothing yields an empty arranger.
    ''' It is registered, and ArrangerSited raised, only after the import.
    ''' </summary>
    Private Function AddArranger(ByVal file As IO.Stream) As TileArranger

        If Me.HostControl Is Nothing Then Throw New InvalidOperationException("Can not add an arranger until SiteArrangers is called with a valid host control.")

        Dim Arranger As New TileArranger
        Dim Page As TabPage

        With Arranger
            .Size = New System.Drawing.Size(256, 256)
            AddHandler .TsaGrabbed, AddressOf Arranger_TsaGrabbed
            .SelectedBlock = _SelectedBlock
            .SelectedPalette = _SelectedPalette
        End With

        Page = New TabPage
        Page.Controls.Add(Arranger)
        HostControl.TabPages.Add(Page)

        If Not file Is Nothing Then Call Arranger.ImportLayout(file)

        Arrangers.Add(Arranger)
        OwningTabs.Add(Arranger, Page)
        RaiseEvent ArrangerSited(Me, New ArrangerSitedEventArgs(Arranger, Page))

        Return Arranger

    End Function

    Public Function AddNewArranger() As TileArranger
        Return AddArranger(Nothing)
    End Function

    ''' <summary>
    ''' For index 0 only, an older single file named Arranger.bin is renamed to Arranger0.bin, so
    ''' later loads use the numbered scheme. Returns Nothing for a missing file or on the two caught
    ''' exception types; the caller disposes the stream.
    ''' </summary>
    Public Function GetArrangerFileForReading(ByVal index As Integer) As IO.Stream

        Dim Filepath As String = GetArrangerFilename(index)

        If Not IO.File.Exists(Filepath) Then
            If index <> 0 Then Return Nothing

            Dim LegacyFilename As String = GetLegacyArrangerFilename()
            If Not IO.File.Exists(LegacyFilename) Then Return Nothing
            IO.File.Move(LegacyFilename, Filepath)

        End If

        Try
            Return IO.File.Open(Filepath, IO.FileMode.Open, IO.FileAccess.Read)
        Catch ex As UnauthorizedAccessException
            Return Nothing
        Catch Ex As IO.IOException
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' FileMode.Create truncates an existing file, so no trailing bytes from a longer earlier
    ''' layout survive.
    ''' </summary>
    Public Function GetArrangerFileForWriting(ByVal index As Integer) As IO.Stream

        Dim Filepath As String = GetArrangerFilename(index)

        Try
            Return IO.File.Open(Filepath, IO.FileMode.Create, IO.FileAccess.Write)
        Catch ex As UnauthorizedAccessException
            Return Nothing
        Catch Ex As IO.IOException
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' ArrangerUnsiting is raised while the arranger and page are still live; ArrangerUnsited
    ''' handlers receive both after they have been disposed.
    ''' </summary>
    Public Sub RemoveArranger(ByVal index As Integer, ByVal deleteFile As Boolean)

        Dim Arranger As TileArranger = Arrangers(index)
        Dim Page As TabPage = OwningTabs(Arranger)
        RaiseEvent ArrangerUnsiting(Me, New ArrangerSitedEventArgs(Arranger, Page))

        RemoveHandler Arranger.TsaGrabbed, AddressOf Arranger_TsaGrabbed
        HostControl.TabPages.Remove(Page)
        Page.Dispose()
        Arranger.Dispose()

        If deleteFile Then
            ' Deletes the highest-numbered file rather than the file for index, because the
            ' remaining arrangers shift down one position and the next save rewrites only indices
            ' 0 to n-2. With three arrangers, removing index 0 deletes Arranger2.bin.
            Dim FilePath As String = GetArrangerFilename(Arrangers.Count - 1)
            Try : IO.File.Delete(FilePath) : Catch ex As UnauthorizedAccessException : Catch Ex As IO.IOException : End Try
        End If

        Arrangers.Remove(Arranger)
        OwningTabs.Remove(Arranger)
        RaiseEvent ArrangerUnsited(Me, New ArrangerSitedEventArgs(Arranger, Page))

    End Sub

    Private Function GetArrangerFilename(ByVal index As Integer) As String

        'This should be equal to the directory in which the application executable resides.
        Dim BaseDirectory As String = IO.Path.GetDirectoryName(Application.ExecutablePath)
        Return IO.Path.Combine(BaseDirectory, "Arranger" & index.ToString & ".bin")

    End Function

    Private Function GetLegacyArrangerFilename() As String

        Dim BaseDirectory As String = IO.Path.GetDirectoryName(Application.ExecutablePath)
        Return IO.Path.Combine(BaseDirectory, "Arranger.bin")

    End Function

    Private _SelectedBlock As TSA
    ''' <summary>
    ''' The setter stores the value and pushes it to every current arranger; AddArranger copies the
    ''' stored value into new ones.
    ''' </summary>
    Public Property SelectedBlock() As TSA
        Get
            Return _SelectedBlock
        End Get
        Set(ByVal value As TSA)
            _SelectedBlock = value
            For Each Arranger As TileArranger In Arrangers
                Arranger.SelectedBlock = value
            Next
        End Set
    End Property

    Private _SelectedPalette As Int32
    Public Property SelectedPalette() As Integer
        Get
            Return _SelectedPalette
        End Get
        Set(ByVal value As Integer)
            _SelectedPalette = value
            For Each Arranger As TileArranger In Arrangers
                Arranger.SelectedPalette = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' Only arrangers present now receive the bitmap and palette; this manager does not keep them
    ''' for arrangers added later.
    ''' </summary>
    Public Sub SetPatterns(ByVal linearPatterns As Bitmap, ByVal palette As Nes.CompositePalette)
        For Each Arranger As TileArranger In Arrangers
            Arranger.SetPatterns(linearPatterns, palette)
        Next
    End Sub

    ''' <summary>
    ''' Copies the sender's block and palette into the manager, then runs the property setters so
    ''' every arranger, the sender included, matches before TsaGrabbed is raised again with the
    ''' original args. Senders that are not a TileArranger are ignored.
    ''' </summary>
    Private Sub Arranger_TsaGrabbed(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Arranger As TileArranger = TryCast(sender, TileArranger)
        If Arranger Is Nothing Then Exit Sub
        _SelectedBlock = Arranger.SelectedBlock
        _SelectedPalette = Arranger.SelectedPalette
        Me.SelectedBlock = _SelectedBlock
        Me.SelectedPalette = _SelectedPalette
        RaiseEvent TsaGrabbed(Me, e)
    End Sub

    Public ReadOnly Property ArrangerCount() As Integer
        Get
            Return Arrangers.Count
        End Get
    End Property

End Class

Public Class ArrangerSitedEventArgs
    Inherits EventArgs
    Sub New(ByVal arranger As TileArranger, ByVal page As TabPage)
        _Arranger = arranger
        _TabPage = page
    End Sub
    Dim _Arranger As TileArranger
    Public ReadOnly Property TileArranger() As TileArranger
        Get
            Return _Arranger
        End Get
    End Property
    Dim _TabPage As TabPage
    Public ReadOnly Property TabPage() As TabPage
        Get
            Return _TabPage
        End Get
    End Property
End Class
