''' <summary>
''' Starts the application: it loads the TSA table and the ROM format spec before the main form
''' runs, then holds shared state that other forms reach through this module. TSAs is filled from a
''' text file beside the executable. RomFormat starts from the built-in default and is replaced by
''' the on-disk copy when that copy can be read. The module also owns the single legend window and
''' the map window, tracking their closing through event handlers so each can be shown again later.
''' </summary>
Public Module Program
    Private Const TsaFilename As String = "TsaList.txt"

    Public Sub Main()
        ' TSA data and the ROM format are loaded before the main form is created.
        LoadTsaList()
        LoadRomFormat()

        Application.EnableVisualStyles()
        _MainForm = New Form1
        Application.Run(_MainForm)
    End Sub


    Public ReadOnly ArrangerFilepath As String = IO.Path.Combine(Application.StartupPath, "Arranger.bin")
    Public ReadOnly RomConfigFilepath As String = IO.Path.Combine(Application.StartupPath, "RomFormat.txt")
    ''' <summary>
    ''' Shared TSA table used when expanding TSA screens; LoadTsaList fills it at startup.
    ''' </summary>
    Public ReadOnly TSAs As New TsaList

    Public Sub ShowLegend()
        ' Only one legend is open at a time; the FormClosed handler clears the field so a later
        ' call creates a new one.
        If _LegendForm Is Nothing Then
            _LegendForm = New frmLegend()
            _LegendForm.Owner = _MainForm
            _LegendForm.Show()
        Else
            _LegendForm.BringToFront()
        End If
    End Sub

    Private WithEvents _LegendForm As frmLegend

    ''' <summary>
    ''' Parsed from the built-in resource, so a spec exists even when the file on disk cannot be
    ''' read.
    ''' </summary>
    Public RomFormat As New RomSpec(New IO.StringReader(My.Resources.DefaultRomFormat))

    Private Sub LoadRomFormat()
        Try
            ' On first run the built-in default is written out, then read back below like any
            ' user-edited file.
            If Not IO.File.Exists(RomConfigFilepath) Then
                'Save the default RomFormat.txt
                IO.File.WriteAllText(RomConfigFilepath, My.Resources.DefaultRomFormat)
            End If

            If IO.File.Exists(RomConfigFilepath) Then
                Using stream As IO.Stream = IO.File.Open(RomConfigFilepath, IO.FileMode.Open)
                    Dim reader As New IO.StreamReader(stream)
                    RomFormat = New RomSpec(reader)
                End Using
            End If

        Catch ex As IO.IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub
    Private Sub LoadTsaList()
        Dim filepath As String = IO.Path.Combine(Application.StartupPath, TsaFilename)
        ' A missing file only warns; the table stays as constructed.
        If Not IO.File.Exists(filepath) Then
            MessageBox.Show("Warning: TsaList.txt not found.")
            Return
        End If

        Dim s() As String = IO.File.ReadAllLines(filepath)
        Dim ParseErrors As New List(Of Integer)
        For lineNum As Integer = 0 To s.Length - 1
            Dim line As String = s(lineNum)
            'Remove comments
            Dim commentPos As Integer = line.IndexOf(";"c)
            If commentPos >= 0 Then
                line = line.Substring(0, commentPos)
            End If
            line = line.Trim()

            If Not String.IsNullOrEmpty(line) Then
                'Try to parse the tsa line
                Dim colonPos As Integer = line.IndexOf(":"c)
                ' Each non-blank line must be "index: values". Failures are collected as 1-based
                ' line numbers instead of stopping the load.
                If colonPos < 0 Then
                    ParseErrors.Add(lineNum + 1)
                Else
                    'Get left and right sides of colon
                    Dim left As String = line.Substring(0, colonPos).Trim()
                    Dim right As String = line.Substring(colonPos + 1).Trim()

                    'Parse
                    Dim tsaIndex As Integer
                    ' The index is hex and must fit a byte: "1A" gives 26, while "100" gives 256
                    ' and is rejected.
                    If Not Integer.TryParse(left, Globalization.NumberStyles.HexNumber, Nothing, tsaIndex) OrElse tsaIndex < 0 OrElse tsaIndex > 255 Then
                        ParseErrors.Add(lineNum + 1) 'invalid left hand side
                        Continue For
                    End If

                    Dim values() As Byte = ParseHex(right)
                    ' The right side must yield exactly four bytes, one per tile of the 2 by 2
                    ' block.
                    If values Is Nothing OrElse values.Length <> 4 Then
                        ParseErrors.Add(lineNum + 1) 'invalid right hand side
                        Continue For
                    End If

                    'That worked. Save the data to the table.
                    TSAs.SetTsa(tsaIndex, New TSA(values(0), values(1), values(2), values(3)))
                End If
            End If
        Next

        If ParseErrors.Count > 0 Then
            Dim message As String = ParseErrors(0).ToString()
            For i As Integer = 1 To ParseErrors.Count - 1
                message &= ", " & ParseErrors(i).ToString()
            Next
            MessageBox.Show("Error on TSA file line(s): " & message)
        End If
    End Sub

    Private Sub LegendFormClosed() Handles _LegendForm.FormClosed
        _LegendForm = Nothing
    End Sub

    Public ReadOnly Property Rom() As ZeldaRom
        Get
            ' Valid only once Main has created the main form.
            Return _MainForm.Rom
        End Get
    End Property

    Private _MainForm As Form1

    Public ReadOnly Property MainForm() As Form1
        Get
            Return _MainForm
        End Get
    End Property

#Region "WindowShowing stuff"
    Private WithEvents MapWindow As frmMap
    Public Event MapVisibleChanged As EventHandler

    Public Property ShowMap() As Boolean
        Get
            ' A window that was closed, disposed or hidden counts as not shown.
            If MapWindow Is Nothing OrElse MapWindow.IsDisposed OrElse (Not MapWindow.Visible) Then
                Return False
            End If
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Comparing with the current state makes a repeated set do nothing.
            If value <> ShowMap Then
                If value = False Then
                    ' Closing the modeless window disposes it, and its Disposed handler raises
                    ' MapVisibleChanged.
                    MapWindow.Close()
                    MapWindow = Nothing
                Else
                    MapWindow = New frmMap()
                    MapWindow.Owner = MainForm
                    MapWindow.Show()
                    RaiseEvent MapVisibleChanged(Nothing, EventArgs.Empty)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raising the event here covers both closing through ShowMap and the user closing the window.
    ''' </summary>
    Private Sub MapWindowClosed() Handles MapWindow.Disposed
        'Window was closed.
        RaiseEvent MapVisibleChanged(Nothing, EventArgs.Empty)
    End Sub
#End Region
End Module
