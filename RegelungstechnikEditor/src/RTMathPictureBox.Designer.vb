Partial Class RTMathPictureBox
  Inherits Wolfram.NETLink.UI.MathPictureBox

  'Wichtig für den Designer
  'Nicht innerhalb der Prozedur bearbeiten.
  Friend WithEvents ImageListBusyTick As System.Windows.Forms.ImageList
  Private components As System.ComponentModel.IContainer

  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RTMathPictureBox))
    Me.ImageListBusyTick = New System.Windows.Forms.ImageList(Me.components)
    '
    'ImageListBusyTick
    '
    Me.ImageListBusyTick.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
    Me.ImageListBusyTick.ImageSize = New System.Drawing.Size(66, 23)
    Me.ImageListBusyTick.ImageStream = CType(resources.GetObject("ImageListBusyTick.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.ImageListBusyTick.TransparentColor = System.Drawing.Color.Transparent

  End Sub

End Class
