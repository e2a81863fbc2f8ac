''' <summary>
''' Shows one area cave in PropertyGrid1 through a CaveDataProxy: setting Area hands it to the
''' proxy, and each combo box selection becomes the proxy's CaveIndex. ShowCave does nothing while
''' Area is Nothing, so the constructor's selection of index 0 displays nothing yet.
''' </summary>
Public Class frmEditCave

    Private CaveEditor As New CaveDataProxy
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.cboCaves.SelectedIndex = 0
    End Sub

    Private _Area As AreaData
    Public Property Area() As AreaData
        Get
            Return _Area
        End Get
        Set(ByVal value As AreaData)
            _Area = value
            CaveEditor.Area = value
            ShowCave()
        End Set
    End Property

    Private Sub cboCaves_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCaves.SelectedIndexChanged
        ShowCave()
    End Sub
    Public Sub ShowCave()
        If Me.cboCaves.SelectedIndex >= 0 And Not _Area Is Nothing Then
            CaveEditor.CaveIndex = Me.cboCaves.SelectedIndex
            Me.PropertyGrid1.SelectedObject = CaveEditor
        End If
    End Sub
End Class
