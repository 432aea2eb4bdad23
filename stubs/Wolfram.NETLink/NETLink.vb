' Stand-in for the Mathematica kernel link (Wolfram .NET/Link). It computes nothing: no kernel is
' started, and every command is answered unevaluated, as a kernel answers an expression it has no
' rules for.
Imports System.Text.RegularExpressions

Namespace Wolfram.NETLink

  Public Interface IKernelLink
    Sub Connect()
    Sub Connect(ByVal timeoutMillis As Long)
    Sub WaitAndDiscardAnswer()
    Sub TerminateKernel()
    Sub Close()
    Function EvaluateToInputForm(ByVal expr As String, ByVal pageWidth As Integer) As String
  End Interface

  Public Class MathLinkException
    Inherits Exception

    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub
  End Class

  ''' <summary>A link to no kernel: it connects and terminates at once and evaluates nothing.</summary>
  Friend Class StandInKernelLink
    Implements IKernelLink

    Public Sub Connect() Implements IKernelLink.Connect
    End Sub

    Public Sub Connect(ByVal timeoutMillis As Long) Implements IKernelLink.Connect
    End Sub

    Public Sub WaitAndDiscardAnswer() Implements IKernelLink.WaitAndDiscardAnswer
    End Sub

    Public Sub TerminateKernel() Implements IKernelLink.TerminateKernel
    End Sub

    Public Sub Close() Implements IKernelLink.Close
    End Sub

    Public Function EvaluateToInputForm(ByVal expr As String, ByVal pageWidth As Integer) As String Implements IKernelLink.EvaluateToInputForm
      Return expr
    End Function
  End Class

  Public Class MathLinkFactory
    Public Shared Function CreateKernelLink(ByVal connectionString As String) As IKernelLink
      Return New StandInKernelLink()
    End Function
  End Class

  ''' <summary>
  ''' Answers each command unevaluated. A command whose last statement calls a predicate (a head
  ''' ending in Q) answers True.
  ''' </summary>
  Public Class MathKernel
    Public Enum ResultFormatType
      InputForm = 0
      OutputForm = 1
      StandardForm = 2
      TraditionalForm = 3
    End Enum

    Private _result As String = ""

    Public Sub New(ByVal link As IKernelLink)
      Me.Link = link
    End Sub

    Public Property Link As IKernelLink
    Public Property AutoCloseLink As Boolean
    Public Property ResultFormat As ResultFormatType = ResultFormatType.OutputForm

    Public ReadOnly Property IsConnected() As Boolean
      Get
        Return Link IsNot Nothing
      End Get
    End Property

    Public ReadOnly Property Result() As Object
      Get
        Return _result
      End Get
    End Property

    Public Sub Compute(ByVal command As String)
      If command Is Nothing Then command = ""
      Dim statements As String() = command.Trim().Split(New Char() {";"c, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
      Dim last As String = ""
      If statements.Length > 0 Then last = statements(statements.Length - 1).Trim()
      If Regex.IsMatch(last, "^[A-Za-z$][A-Za-z0-9$]*Q\[") Then
        _result = "True"
      Else
        _result = command
      End If
    End Sub
  End Class

End Namespace

Namespace Wolfram.NETLink.UI

  ''' <summary>
  ''' A picture box that shows, instead of the kernel's picture, the command it was given, written
  ''' on a white image of its size.
  ''' </summary>
  Public Class MathPictureBox
    Inherits PictureBox

    Private _command As String

    Public Sub New()
      MyBase.New()
    End Sub

    Public Property Link As IKernelLink
    Public Property PictureType As String = "Automatic"
    Public Property UseFrontEnd As Boolean = True

    Public Property MathCommand() As String
      Get
        Return _command
      End Get
      Set(ByVal Value As String)
        _command = Value
        If Link Is Nothing OrElse String.IsNullOrEmpty(Value) Then Return
        Dim bmp As New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
        Using g As Graphics = Graphics.FromImage(bmp), f As New Font(FontFamily.GenericSansSerif, 8)
          g.Clear(Color.White)
          g.DrawString(Value, f, Brushes.Black, New RectangleF(2, 2, bmp.Width - 4, bmp.Height - 4))
        End Using
        Image = bmp
      End Set
    End Property
  End Class

End Namespace
