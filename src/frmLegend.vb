''' <summary>
''' Loads the editor legend resource as rich text on a white background.
''' </summary>
Public Class frmLegend
   Private Sub frmLegend_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      RichTextBox1.BackColor = Color.White
      RichTextBox1.Rtf = My.Resources.editor_legend
   End Sub
End Class
