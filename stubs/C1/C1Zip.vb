' Replaces ComponentOne's C1.C1Zip for this project: streams that write and read one zlib stream
' (RFC 1950: two header bytes, deflate data, Adler-32 of the data) on DeflateStream.
Imports System.IO
Imports System.IO.Compression

Namespace C1.C1Zip

  Public Enum CompressionLevelEnum
    NoCompression = 0
    BestSpeed = 1
    BestCompression = 9
    DefaultCompression = -1
  End Enum

  ''' <summary>
  ''' Compresses what is written to it into the base stream. Flush writes the whole zlib stream of
  ''' everything written so far, so the base stream holds a complete file after each Flush even
  ''' when it is closed before this writer.
  ''' </summary>
  Public Class C1ZStreamWriter
    Inherits Stream

    Private _base As Stream
    Private _level As CompressionLevelEnum
    Private _data As New MemoryStream()
    Private _start As Long
    Private _flushed As Boolean

    Public Sub New(ByVal baseStream As Stream, ByVal level As CompressionLevelEnum)
      _base = baseStream
      _level = level
      If _base.CanSeek Then _start = _base.Position
    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property CanSeek As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property Length As Long
      Get
        Return _data.Length
      End Get
    End Property

    Public Overrides Property Position As Long
      Get
        Return _data.Length
      End Get
      Set(ByVal value As Long)
        Throw New NotSupportedException()
      End Set
    End Property

    Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
      ' Written data is only kept in memory, and the base stream receives the whole compressed
      ' stream at each Flush or Close, whereas ComponentOne's writer compresses the data into the
      ' base stream as it is written.
      _data.Write(buffer, offset, count)
      _flushed = False
    End Sub

    Public Overrides Sub Flush()
      If _flushed Then Return
      If _base.CanSeek Then
        _base.Position = _start
      ElseIf _base.Position <> _start Then
        Return
      End If
      Dim bytes As Byte() = _data.ToArray()
      _base.WriteByte(&H78)
      _base.WriteByte(&H9C)
      Dim level As CompressionLevel = CompressionLevel.Optimal
      If _level = CompressionLevelEnum.NoCompression Then level = CompressionLevel.NoCompression
      If _level = CompressionLevelEnum.BestSpeed Then level = CompressionLevel.Fastest
      Using deflate As New DeflateStream(_base, level, True)
        deflate.Write(bytes, 0, bytes.Length)
      End Using
      Dim sum As UInteger = adler32(bytes)
      _base.WriteByte(CByte((sum >> 24) And &HFF))
      _base.WriteByte(CByte((sum >> 16) And &HFF))
      _base.WriteByte(CByte((sum >> 8) And &HFF))
      _base.WriteByte(CByte(sum And &HFF))
      If _base.CanSeek Then _base.SetLength(_base.Position)
      _base.Flush()
      _flushed = True
    End Sub

    Private Shared Function adler32(ByVal bytes As Byte()) As UInteger
      Dim a As UInteger = 1
      Dim b As UInteger = 0
      For Each x As Byte In bytes
        a = (a + x) Mod 65521UI
        b = (b + a) Mod 65521UI
      Next
      Return (b << 16) Or a
    End Function

    Public Overrides Sub Close()
      If _base IsNot Nothing AndAlso _base.CanWrite Then Flush()
      _base = Nothing
      MyBase.Close()
    End Sub

    Public Overrides Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
      Throw New NotSupportedException()
    End Function

    Public Overrides Function Seek(ByVal offset As Long, ByVal origin As SeekOrigin) As Long
      Throw New NotSupportedException()
    End Function

    Public Overrides Sub SetLength(ByVal value As Long)
      Throw New NotSupportedException()
    End Sub
  End Class

  ''' <summary>Reads the data of one zlib stream; a stream that ends without its trailer is read too.</summary>
  Public Class C1ZStreamReader
    Inherits Stream

    Private _inflate As DeflateStream

    Public Sub New(ByVal baseStream As Stream)
      ' The two zlib header bytes are skipped without being checked, and the Adler-32 trailer is
      ' never verified, whereas ComponentOne's reader, built on zlib, rejects a stream whose
      ' header is not valid.
      baseStream.ReadByte()
      baseStream.ReadByte()
      _inflate = New DeflateStream(baseStream, CompressionMode.Decompress, True)
    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property CanSeek As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property Length As Long
      Get
        Throw New NotSupportedException()
      End Get
    End Property

    Public Overrides Property Position As Long
      Get
        Throw New NotSupportedException()
      End Get
      Set(ByVal value As Long)
        Throw New NotSupportedException()
      End Set
    End Property

    Public Overrides Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
      Return _inflate.Read(buffer, offset, count)
    End Function

    Public Overrides Sub Close()
      _inflate.Close()
      MyBase.Close()
    End Sub

    Public Overrides Sub Flush()
    End Sub

    Public Overrides Function Seek(ByVal offset As Long, ByVal origin As SeekOrigin) As Long
      Throw New NotSupportedException()
    End Function

    Public Overrides Sub SetLength(ByVal value As Long)
      Throw New NotSupportedException()
    End Sub

    Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
      Throw New NotSupportedException()
    End Sub
  End Class

End Namespace
