''' <summary>
''' Sets the background to BackImage's current image on every Paint event.
''' </summary>
Public Class HeaderControl

    Private Sub HeaderControl_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Me.BackgroundImage = BackImage.Image

    End Sub
End Class
