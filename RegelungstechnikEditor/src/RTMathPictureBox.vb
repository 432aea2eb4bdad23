' Draws a picture box's normal content and, during a busy phase, overlays an animation frame at
' the bottom-left corner. busyTickStart opens the phase, repeated busyTick calls advance and
' repaint the frame, and busyTickEnd closes it; OnPaint reads the busy fields they share.
Imports Wolfram.NETLink
Imports Wolfram.NETLink.UI
Imports System.Drawing
Imports GraphicEditorLibIII
Imports System.Windows.Forms

Public Class RTMathPictureBox
  Friend isBusy As Boolean = False
  Friend busyTickValue As Long = 0
  Friend busyTickImage As Image
  Friend isBusyTickInit As Boolean = True
  Friend busyTickInitValue As Long = 0

  Public Sub New()
    MyBase.New()

    'Dieser Aufruf ist fuer Windows Form-Designer erforderlich.
    InitializeComponent()

    createAll()
  End Sub

  Public Sub createAll()
  End Sub

  Public Sub busyTickStart()
    busyTickValue = 0
    isBusyTickInit = True
    busyTickInitValue = 0
    isBusy = True
  End Sub

  Public Sub busyTick()
    Dim indx As Integer = busyTickValue Mod 7
    ' The first ten ticks after busyTickStart only count up. The eleventh shows frame 0, and then
    ' frames 0 to 6 repeat, so ImageListBusyTick needs seven images.
    If isBusyTickInit AndAlso busyTickInitValue < 10 Then
      busyTickInitValue += 1
    Else
      isBusyTickInit = False
      If busyTickValue = 6 Then
        busyTickValue = 0
      Else
        busyTickValue += 1
      End If
      busyTickImage = ImageListBusyTick.Images(indx)
      Me.Refresh()
    End If
  End Sub

  Public Sub busyTickEnd()
    isBusy = False
    Me.Refresh()
  End Sub

  Public Sub SnapShotTo(ByVal g As Graphics)
    ' Paints only the base content into the given Graphics, leaving out the busy frame.
    Dim pe As New PaintEventArgs(g, New Rectangle(0, 0, Me.Width, Me.Height))
    MyBase.OnPaint(pe)
  End Sub

  Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
    pe.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
    MyBase.OnPaint(pe)
    ' The frame is drawn only while busy and after at least one frame has been picked, with its
    ' bottom edge on the control's bottom edge.
    If Not isBusy OrElse busyTickImage Is Nothing Then Exit Sub
    Dim p As New Point(0, Me.Height - busyTickImage.Height)
    pe.Graphics.DrawImage(busyTickImage, p)
  End Sub

End Class
