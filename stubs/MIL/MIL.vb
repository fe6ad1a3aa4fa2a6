' Stand-in for the Matrox Imaging Library (MIL) .NET API (namespace Matrox.MatroxImagingLibrary).
' Written from the callers in src/ and shared/mil-constants.md only; it interprets exactly the numbers
' the callers pass and raises MILException for others (display and graphics calls accept any). Using
' an id that is not allocated raises MILException; freeing M_NULL or a freed id does nothing, and
' freeing an object frees what it owns (a system its objects, a buffer its children, a display its
' overlay).
'
' Real work, computed from the caller's pixels:
'   buffers (8-bit grey; children share their parent's pixels), file load (any image System.Drawing
'   reads, converted to grey) and BMP export (8-bit greyscale); Mim convolve (3x3 smooth, 3x3
'   Laplacian), binarize, binary close, row/column projection, min/max statistics, |a-b|; Mblob
'   8-connected blobs with a binary centre of gravity and box, range selection; Mocr reading with a
'   plain text font; Mmod normalized cross-correlation search; MdigFocus sharpness scan.
' Plain (a device, a renderer):
'   the digitizer grabs image files ch0.bmp .. ch7.bmp from the folder named by MIL_CAMERA_DIR (read
'   at each grab; a continuous grab takes one frame when it starts and one when halted; with no file
'   a grab leaves the buffer as it is and MdigFocus answers -1);
'   the display only keeps the selected buffer, zoom and an overlay buffer; Mgra*, MblobDraw,
'   MmodDraw and MocrDraw draw nothing and check no ids; MocrImportFont and MocrCalibrateFont
'   check their ids and do nothing; MbufSave writes the same BMP as MbufExport.
'
' Font file (MocrRestoreFont), plain text, one item a line:
'   MIL-STANDIN-FONT
'   CHAR_SIZE_X 8
'   CHAR_SIZE_Y 12
'   STRING_SIZE 5
'   CHAR A            then CHAR_SIZE_Y rows of CHAR_SIZE_X characters, '#' = ink, anything else
'   ..####..          (normally '.') = background; blank lines between items are ignored.
'   CHAR B ...
'   Ink is dark on a light background in the images read.
' Model file (MmodRestore): an image file (normally BMP bytes, whatever the extension, e.g.
'   "part.mmf"); the whole image is the model and its reference point is its centre.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>Identifier of a MIL object; 0 is M_NULL.</summary>
Public Structure MIL_ID
    Private ReadOnly v As Long
    Public Sub New(value As Long)
        v = value
    End Sub
    Friend ReadOnly Property Value As Long
        Get
            Return v
        End Get
    End Property
    Public Shared Operator =(a As MIL_ID, b As MIL_ID) As Boolean
        Return a.v = b.v
    End Operator
    Public Shared Operator <>(a As MIL_ID, b As MIL_ID) As Boolean
        Return a.v <> b.v
    End Operator
    Public Shared Narrowing Operator CType(value As Long) As MIL_ID
        Return New MIL_ID(value)
    End Operator
    Public Shared Narrowing Operator CType(id As MIL_ID) As Long
        Return id.v
    End Operator
    Public Overrides Function Equals(obj As Object) As Boolean
        Return TypeOf obj Is MIL_ID AndAlso DirectCast(obj, MIL_ID).v = v
    End Function
    Public Overrides Function GetHashCode() As Integer
        Return v.GetHashCode()
    End Function
    Public Overrides Function ToString() As String
        Return v.ToString(CultureInfo.InvariantCulture)
    End Function
End Structure

''' <summary>MIL integer (64-bit).</summary>
Public Structure MIL_INT
    Private ReadOnly v As Long
    Public Sub New(value As Long)
        v = value
    End Sub
    Public Shared Widening Operator CType(value As Integer) As MIL_INT
        Return New MIL_INT(value)
    End Operator
    Public Shared Widening Operator CType(value As Long) As MIL_INT
        Return New MIL_INT(value)
    End Operator
    Public Shared Narrowing Operator CType(value As MIL_INT) As Integer
        Return CInt(value.v)
    End Operator
    Public Shared Widening Operator CType(value As MIL_INT) As Long
        Return value.v
    End Operator
    Public Shared Widening Operator CType(value As MIL_INT) As Double
        Return value.v
    End Operator
    Public Shared Operator +(a As MIL_INT, b As MIL_INT) As MIL_INT
        Return New MIL_INT(a.v + b.v)
    End Operator
    Public Shared Operator -(a As MIL_INT, b As MIL_INT) As MIL_INT
        Return New MIL_INT(a.v - b.v)
    End Operator
    Public Shared Operator =(a As MIL_INT, b As MIL_INT) As Boolean
        Return a.v = b.v
    End Operator
    Public Shared Operator <>(a As MIL_INT, b As MIL_INT) As Boolean
        Return a.v <> b.v
    End Operator
    Public Shared Operator <(a As MIL_INT, b As MIL_INT) As Boolean
        Return a.v < b.v
    End Operator
    Public Shared Operator >(a As MIL_INT, b As MIL_INT) As Boolean
        Return a.v > b.v
    End Operator
    Public Shared Operator <=(a As MIL_INT, b As MIL_INT) As Boolean
        Return a.v <= b.v
    End Operator
    Public Shared Operator >=(a As MIL_INT, b As MIL_INT) As Boolean
        Return a.v >= b.v
    End Operator
    Public Overrides Function Equals(obj As Object) As Boolean
        Return TypeOf obj Is MIL_INT AndAlso DirectCast(obj, MIL_INT).v = v
    End Function
    Public Overrides Function GetHashCode() As Integer
        Return v.GetHashCode()
    End Function
    Public Overrides Function ToString() As String
        Return v.ToString(CultureInfo.InvariantCulture)
    End Function
End Structure

Public Class MILException
    Inherits Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Delegate Function MIL_FOCUS_HOOK_FUNCTION_PTR(HookType As MIL_INT, Position As MIL_INT, UserDataHookPtr As IntPtr) As MIL_INT

#Region "Objects"
Friend Class MilObj
    Friend Id As Long
    Friend Owner As Long
End Class
Friend Class MilApp : Inherits MilObj : End Class
Friend Class MilSys : Inherits MilObj : End Class
Friend Class MilGra : Inherits MilObj : End Class

Friend Class MilBuf
    Inherits MilObj
    Friend Root As Byte(), RootW As Integer, OffX As Integer, OffY As Integer, W As Integer, H As Integer
    ''' <summary>Copy of the pixels, row-major W x H.</summary>
    Friend Function Read() As Byte()
        Dim a(W * H - 1) As Byte
        For y As Integer = 0 To H - 1
            Buffer.BlockCopy(Root, (OffY + y) * RootW + OffX, a, y * W, W)
        Next
        Return a
    End Function
    ''' <summary>Writes the overlap of a row-major sw x sh image into this buffer.</summary>
    Friend Sub Write(src As Byte(), sw As Integer, sh As Integer)
        Dim cw As Integer = Math.Min(sw, W), ch As Integer = Math.Min(sh, H)
        If cw <= 0 Then Return
        For y As Integer = 0 To ch - 1
            Buffer.BlockCopy(src, y * sw, Root, (OffY + y) * RootW + OffX, cw)
        Next
    End Sub
End Class

Friend Class MilDisp
    Inherits MilObj
    Friend Selected As MIL_ID, Overlay As MIL_ID, ZoomX As Double = 1, ZoomY As Double = 1
End Class

Friend Class MilDig
    Inherits MilObj
    Friend Channel As Integer, MirrorX As Boolean, MirrorY As Boolean, Grabbing As Boolean, Target As MIL_ID
End Class

Friend Class MilImResult
    Inherits MilObj
    Friend IsProj As Boolean, Values As Double() = New Double() {}, Min As Double, Max As Double
End Class

Friend Class MilBlobList
    Inherits MilObj
    Friend Features As New List(Of Long)
End Class

Friend Class Blob
    Friend N As Long, SumX As Double, SumY As Double, X0 As Integer = Integer.MaxValue, Y0 As Integer = Integer.MaxValue, X1 As Integer = -1, Y1 As Integer = -1
    Friend Included As Boolean = True
    Friend ReadOnly Property CX As Double
        Get
            Return SumX / N
        End Get
    End Property
    Friend ReadOnly Property CY As Double
        Get
            Return SumY / N
        End Get
    End Property
End Class

Friend Class MilBlobResult
    Inherits MilObj
    Friend Blobs As New List(Of Blob)
End Class

Friend Class Glyph
    Friend Ch As Char, Cells As Boolean(,), X0 As Integer, Y0 As Integer, X1 As Integer, Y1 As Integer, HasInk As Boolean
End Class

Friend Class MilOcr
    Inherits MilObj
    Friend SizeX As Integer, SizeY As Integer, StringSizeMax As Integer, StringSize As Integer, StringNumber As Integer = 1
    Friend Glyphs As New List(Of Glyph), Constraints As String()
End Class

Friend Class MilOcrResult
    Inherits MilObj
    Friend Strings As New List(Of String), Scores As New List(Of Double), PosX As New List(Of Double), PosY As New List(Of Double)
End Class

Friend Class Plane
    Friend W As Integer, H As Integer, P As Double(), Sum As Double(), Sq As Double()
    Friend Sub New(px As Byte(), w0 As Integer, h0 As Integer)
        W = w0 : H = h0
        ReDim P(W * H - 1)
        For i As Integer = 0 To P.Length - 1
            P(i) = px(i)
        Next
        Integrate()
    End Sub
    Friend Sub New(src As Plane, f As Integer)
        W = src.W \ f : H = src.H \ f
        ReDim P(W * H - 1)
        For y As Integer = 0 To H - 1
            For x As Integer = 0 To W - 1
                Dim s As Double = 0
                For j As Integer = 0 To f - 1
                    For i As Integer = 0 To f - 1
                        s += src.P((y * f + j) * src.W + x * f + i)
                    Next
                Next
                P(y * W + x) = s / (f * f)
            Next
        Next
        Integrate()
    End Sub
    ''' <summary>Summed-area tables of values and squares, (W+1) x (H+1).</summary>
    Private Sub Integrate()
        ReDim Sum((W + 1) * (H + 1) - 1)
        ReDim Sq((W + 1) * (H + 1) - 1)
        For y As Integer = 1 To H
            Dim rs As Double = 0, rq As Double = 0
            For x As Integer = 1 To W
                Dim v As Double = P((y - 1) * W + x - 1)
                rs += v : rq += v * v
                Sum(y * (W + 1) + x) = Sum((y - 1) * (W + 1) + x) + rs
                Sq(y * (W + 1) + x) = Sq((y - 1) * (W + 1) + x) + rq
            Next
        Next
    End Sub
    Friend Function Rect(t As Double(), x As Integer, y As Integer, rw As Integer, rh As Integer) As Double
        Dim s As Integer = W + 1
        Return t((y + rh) * s + x + rw) - t(y * s + x + rw) - t((y + rh) * s + x) + t(y * s + x)
    End Function
End Class

Friend Class MilModel
    Inherits MilObj
    Friend Img As Plane
End Class

Friend Class Occurrence
    Friend X As Integer, Y As Integer, Score As Double
End Class

Friend Class MilModResult
    Inherits MilObj
    Friend Occ As New List(Of Occurrence), ModelW As Integer, ModelH As Integer
End Class
#End Region

''' <summary>The MIL functions and constants, as Shared members.</summary>
Public Class MIL
    Public Shared ReadOnly M_NULL As MIL_ID = New MIL_ID(0)
    Public Const M_DEFAULT As Long = 268435456
    Public Const M_UNSIGNED As Long = 0

    Private Const TypeBits As Long = &HF000000000L      ' M_TYPE_CHAR .. M_TYPE_MIL_INT64 modifiers
    Private Const M_ANY As Long = 285212672
    Private Const M_STRING_SIZE As Long = &H50000000000L
    Private Shared ReadOnly ChannelTable As Long() = {1073741824, 536870912, 134217728, 16777216, 33554432, 67108864, 8388608, 4194304}

    Private Sub New()
    End Sub

#Region "Id table"
    Private Shared ReadOnly Gate As New Object
    Private Shared ReadOnly Objects As New Dictionary(Of Long, MilObj)
    Private Shared LastId As Long = 0

    Private Shared Function Add(o As MilObj, owner As MIL_ID) As MIL_ID
        SyncLock Gate
            LastId += 1
            o.Id = LastId
            o.Owner = owner.Value
            Objects(o.Id) = o
            Return New MIL_ID(o.Id)
        End SyncLock
    End Function

    Private Shared Function [Get](Of T As MilObj)(id As MIL_ID, fn As String) As T
        SyncLock Gate
            Dim o As MilObj = Nothing
            If Objects.TryGetValue(id.Value, o) AndAlso TypeOf o Is T Then Return DirectCast(o, T)
        End SyncLock
        Throw New MILException(fn & ": invalid MIL_ID " & id.ToString() & " (not allocated, freed or of another kind)")
    End Function

    Private Shared Function Alive(id As MIL_ID) As Boolean
        SyncLock Gate
            Return Objects.ContainsKey(id.Value)
        End SyncLock
    End Function

    ''' <summary>Frees id and everything it owns. M_NULL and ids already freed are ignored.</summary>
    Private Shared Sub Free(Of T As MilObj)(id As MIL_ID, fn As String)
        If id = M_NULL Then Return
        SyncLock Gate
            Dim o As MilObj = Nothing
            If Objects.TryGetValue(id.Value, o) Then
                If Not TypeOf o Is T Then Throw New MILException(fn & ": MIL_ID " & id.ToString() & " is of another kind")
                FreeTree(id.Value)
            ElseIf id.Value < 1 OrElse id.Value > LastId Then
                Throw New MILException(fn & ": MIL_ID " & id.ToString() & " was never allocated")
            End If
        End SyncLock
    End Sub

    Private Shared Sub FreeTree(id As Long)
        Objects.Remove(id)
        Dim kids As New List(Of Long)
        For Each o As MilObj In Objects.Values
            If o.Owner = id Then kids.Add(o.Id)
        Next
        For Each k As Long In kids
            If Objects.ContainsKey(k) Then FreeTree(k)
        Next
    End Sub
#End Region

#Region "Output helpers"
    ''' <summary>value boxed as the type the caller's variable had on the way in.</summary>
    Private Shared Function SameKind(template As Object, value As Double) As Object
        If TypeOf template Is Integer Then Return CInt(value)
        If TypeOf template Is Short Then Return CShort(value)
        If TypeOf template Is Long Then Return CLng(value)
        If TypeOf template Is Single Then Return CSng(value)
        If TypeOf template Is Byte Then Return CByte(value)
        If TypeOf template Is MIL_INT Then Return New MIL_INT(CLng(value))
        If TypeOf template Is MIL_ID Then Return New MIL_ID(CLng(value))
        If TypeOf template Is String Then Return value.ToString(CultureInfo.InvariantCulture)
        Return value
    End Function

    ''' <summary>Fills the caller's pre-sized array in place (as many as fit), or sets a scalar to the first value.</summary>
    Private Shared Sub FillOut(ByRef target As Object, values As IList(Of Double))
        If target Is Nothing Then target = New List(Of Double)(values).ToArray() : Return
        Dim arr As Array = TryCast(target, Array)
        If arr Is Nothing Then target = SameKind(target, If(values.Count > 0, values(0), 0.0)) : Return
        If arr.Rank <> 1 Then Throw New MILException("result array must have one dimension")
        Dim et As Type = arr.GetType().GetElementType()
        For i As Integer = 0 To Math.Min(arr.Length, values.Count) - 1
            arr.SetValue(Convert.ChangeType(values(i), et, CultureInfo.InvariantCulture), i)
        Next
    End Sub

    Private Shared Sub TextOut(ByRef target As Object, s As String)
        If TypeOf target Is StringBuilder Then
            DirectCast(target, StringBuilder).Clear().Append(s)
        ElseIf TypeOf target Is Char() Then
            Dim a As Char() = DirectCast(target, Char())
            For i As Integer = 0 To Math.Min(a.Length, s.Length) - 1
                a(i) = s(i)
            Next
        Else
            target = s
        End If
    End Sub
#End Region

#Region "Image files"
    Private Shared Function LoadGrey(file As String, ByRef w As Integer, ByRef h As Integer) As Byte()
        If Not IO.File.Exists(file) Then Throw New MILException("file not found: " & file)
        Using ms As New MemoryStream(IO.File.ReadAllBytes(file)), bmp As New Bitmap(ms)
            w = bmp.Width : h = bmp.Height
            Dim a(w * h - 1) As Byte, row(w - 1) As Integer
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            Try
                For y As Integer = 0 To h - 1
                    Marshal.Copy(IntPtr.Add(bd.Scan0, y * bd.Stride), row, 0, w)
                    For x As Integer = 0 To w - 1
                        Dim c As Integer = row(x)
                        Dim r As Integer = (c >> 16) And 255, g As Integer = (c >> 8) And 255, b As Integer = c And 255
                        a(y * w + x) = CByte((r * 299 + g * 587 + b * 114 + 500) \ 1000)
                    Next
                Next
            Finally
                bmp.UnlockBits(bd)
            End Try
            Return a
        End Using
    End Function

    ''' <summary>8-bit greyscale BMP (grey palette, bottom-up rows padded to 4 bytes).</summary>
    Private Shared Sub WriteBmp(file As String, px As Byte(), w As Integer, h As Integer)
        Dim rowLen As Integer = (w + 3) And Not 3, offBits As Integer = 14 + 40 + 1024
        Using bw As New BinaryWriter(New FileStream(file, FileMode.Create, FileAccess.Write))
            bw.Write(New Byte() {66, 77}) : bw.Write(offBits + rowLen * h) : bw.Write(0) : bw.Write(offBits)
            bw.Write(40) : bw.Write(w) : bw.Write(h) : bw.Write(CShort(1)) : bw.Write(CShort(8)) : bw.Write(0)
            bw.Write(rowLen * h) : bw.Write(2835) : bw.Write(2835) : bw.Write(256) : bw.Write(256)
            For i As Integer = 0 To 255
                bw.Write(New Byte() {CByte(i), CByte(i), CByte(i), 0})
            Next
            Dim pad(rowLen - w - 1) As Byte
            For y As Integer = h - 1 To 0 Step -1
                bw.Write(px, y * w, w)
                bw.Write(pad)
            Next
        End Using
    End Sub
#End Region

#Region "Mapp, Msys"
    Public Shared Sub MappAlloc(InitFlag As Long, ByRef ContextAppIdPtr As MIL_ID)
        ContextAppIdPtr = Add(New MilApp, M_NULL)
    End Sub
    Public Shared Sub MappFree(ContextAppId As MIL_ID)
        Free(Of MilApp)(ContextAppId, "MappFree")
    End Sub
    ''' <summary>"M_DEFAULT" is the host; any board descriptor finds no board here.</summary>
    Public Shared Sub MsysAlloc(SystemDescriptor As String, SystemNum As Long, InitFlag As Long, ByRef SysIdPtr As MIL_ID)
        If SystemDescriptor <> "M_DEFAULT" Then Throw New MILException("MsysAlloc: no system " & SystemDescriptor & " on this computer")
        SysIdPtr = Add(New MilSys, M_NULL)
    End Sub
    Public Shared Sub MsysFree(SysId As MIL_ID)
        Free(Of MilSys)(SysId, "MsysFree")
    End Sub
#End Region

#Region "Mbuf"
    Private Shared Function NewBuf(owner As MIL_ID, w As Long, h As Long, type As Long, fn As String) As MIL_ID
        [Get](Of MilSys)(owner, fn)
        ' Only type 8 is accepted, so 16-bit, 32-bit or floating-point buffers, which MIL
        ' allocates, raise MILException in this stub.
        If type <> 8 Then Throw New MILException(fn & ": only 8-bit unsigned buffers")
        If w < 1 OrElse h < 1 OrElse w * h > 100000000 Then Throw New MILException(fn & ": bad size")
        Dim b As New MilBuf With {.W = CInt(w), .H = CInt(h), .RootW = CInt(w)}
        ReDim b.Root(CInt(w * h) - 1)
        Return Add(b, owner)
    End Function
    Public Shared Sub MbufAlloc2d(SysId As MIL_ID, SizeX As Long, SizeY As Long, Type As Long, Attribute As Long, ByRef BufIdPtr As MIL_ID)
        BufIdPtr = NewBuf(SysId, SizeX, SizeY, Type, "MbufAlloc2d")
    End Sub
    ''' <summary>Any band count gives one grey band.</summary>
    Public Shared Sub MbufAllocColor(SysId As MIL_ID, SizeBand As Long, SizeX As Long, SizeY As Long, Type As Long, Attribute As Long, ByRef BufIdPtr As MIL_ID)
        BufIdPtr = NewBuf(SysId, SizeX, SizeY, Type, "MbufAllocColor")
    End Sub
    Public Shared Sub MbufChild2d(ParentBufId As MIL_ID, OffX As Long, OffY As Long, SizeX As Long, SizeY As Long, ByRef BufIdPtr As MIL_ID)
        Dim p As MilBuf = [Get](Of MilBuf)(ParentBufId, "MbufChild2d")
        If OffX < 0 OrElse OffY < 0 OrElse SizeX < 1 OrElse SizeY < 1 OrElse OffX + SizeX > p.W OrElse OffY + SizeY > p.H Then
            Throw New MILException("MbufChild2d: region outside the parent buffer")
        End If
        Dim c As New MilBuf With {.Root = p.Root, .RootW = p.RootW, .OffX = p.OffX + CInt(OffX), .OffY = p.OffY + CInt(OffY), .W = CInt(SizeX), .H = CInt(SizeY)}
        BufIdPtr = Add(c, ParentBufId)
    End Sub
    Public Shared Sub MbufFree(BufId As MIL_ID)
        Free(Of MilBuf)(BufId, "MbufFree")
    End Sub
    Public Shared Sub MbufClear(BufId As MIL_ID, Color As Double)
        Dim b As MilBuf = [Get](Of MilBuf)(BufId, "MbufClear")
        Dim a(b.W * b.H - 1) As Byte, v As Byte = CByte(Math.Max(0, Math.Min(255, Color)))
        For i As Integer = 0 To a.Length - 1
            a(i) = v
        Next
        b.Write(a, b.W, b.H)
    End Sub
    Public Shared Sub MbufCopy(SrcBufId As MIL_ID, DestBufId As MIL_ID)
        Dim s As MilBuf = [Get](Of MilBuf)(SrcBufId, "MbufCopy"), d As MilBuf = [Get](Of MilBuf)(DestBufId, "MbufCopy")
        d.Write(s.Read(), s.W, s.H)
    End Sub
    Public Shared Sub MbufControl(BufId As MIL_ID, ControlType As Long, ControlValue As Double)
        ' The control type and value are ignored after the id check; MIL applies the buffer
        ' setting.
        [Get](Of MilBuf)(BufId, "MbufControl")
    End Sub
    ''' <summary>Into a Byte(,) indexed [x, y], or a row-major Byte().</summary>
    Public Shared Sub MbufGet(BufId As MIL_ID, UserArray As Object)
        Dim b As MilBuf = [Get](Of MilBuf)(BufId, "MbufGet"), a As Byte() = b.Read()
        If TypeOf UserArray Is Byte(,) Then
            Dim d As Byte(,) = DirectCast(UserArray, Byte(,))
            For y As Integer = 0 To Math.Min(d.GetLength(1), b.H) - 1
                For x As Integer = 0 To Math.Min(d.GetLength(0), b.W) - 1
                    d(x, y) = a(y * b.W + x)
                Next
            Next
        ElseIf TypeOf UserArray Is Byte() Then
            Dim d As Byte() = DirectCast(UserArray, Byte())
            Array.Copy(a, d, Math.Min(a.Length, d.Length))
        Else
            Throw New MILException("MbufGet: needs a Byte array")
        End If
    End Sub
    Public Shared Sub MbufLoad(FileName As String, BufId As MIL_ID)
        Dim b As MilBuf = [Get](Of MilBuf)(BufId, "MbufLoad"), w, h As Integer
        Dim a As Byte() = LoadGrey(FileName, w, h)
        b.Write(a, w, h)
    End Sub
    Public Shared Sub MbufExport(FileName As String, FileFormat As Long, SrcBufId As MIL_ID)
        Dim b As MilBuf = [Get](Of MilBuf)(SrcBufId, "MbufExport")
        ' Only M_BMP is written here, while MIL's MbufExport also writes other file formats such
        ' as TIFF.
        If FileFormat <> 64 Then Throw New MILException("MbufExport: only M_BMP")
        WriteBmp(FileName, b.Read(), b.W, b.H)
    End Sub
    Public Shared Sub MbufSave(FileName As String, BufId As MIL_ID)
        ' MIL's MbufSave writes MIL's own image file format; this stub writes a BMP instead.
        MbufExport(FileName, 64, BufId)
    End Sub
#End Region

#Region "Mim"
    Public Shared Sub MimConvolve(SrcImageBufId As MIL_ID, DestImageBufId As MIL_ID, KernelId As MIL_ID)
        Dim s As MilBuf = [Get](Of MilBuf)(SrcImageBufId, "MimConvolve"), d As MilBuf = [Get](Of MilBuf)(DestImageBufId, "MimConvolve")
        Dim k As Integer(), div As Integer
        Select Case KernelId.Value
            Case 9437184 : k = {1, 1, 1, 1, 1, 1, 1, 1, 1} : div = 9          ' M_SMOOTH: 3x3 mean
            Case 9437186 : k = {-1, -1, -1, -1, 8, -1, -1, -1, -1} : div = 1  ' M_LAPLACIAN_EDGE2
            ' MIL also accepts its other predefined filters and user-built kernels, but this stub
            ' raises MILException for any kernel except these two.
            Case Else : Throw New MILException("MimConvolve: kernel not supported")
        End Select
        Dim a As Byte() = s.Read(), w As Integer = s.W, h As Integer = s.H, o(a.Length - 1) As Byte
        For y As Integer = 0 To h - 1
            For x As Integer = 0 To w - 1
                Dim sum As Integer = 0
                For j As Integer = -1 To 1      ' borders repeat the edge pixels
                    Dim yy As Integer = Math.Min(h - 1, Math.Max(0, y + j))
                    For i As Integer = -1 To 1
                        Dim xx As Integer = Math.Min(w - 1, Math.Max(0, x + i))
                        sum += k((j + 1) * 3 + i + 1) * a(yy * w + xx)
                    Next
                Next
                Dim v As Integer = If(div = 1, sum, (sum + div \ 2) \ div)
                o(y * w + x) = CByte(Math.Max(0, Math.Min(255, v)))
            Next
        Next
        d.Write(o, w, h)
    End Sub

    ''' <summary>Only M_GREATER (5): 255 where src &gt; CondLow, else 0.</summary>
    Public Shared Sub MimBinarize(SrcImageBufId As MIL_ID, DestImageBufId As MIL_ID, Condition As Long, CondLow As Double, CondHigh As Object)
        Dim s As MilBuf = [Get](Of MilBuf)(SrcImageBufId, "MimBinarize"), d As MilBuf = [Get](Of MilBuf)(DestImageBufId, "MimBinarize")
        If Condition <> 5 Then Throw New MILException("MimBinarize: condition not supported")
        Dim a As Byte() = s.Read()
        For i As Integer = 0 To a.Length - 1
            a(i) = If(a(i) > CondLow, CByte(255), CByte(0))
        Next
        d.Write(a, s.W, s.H)
    End Sub

    Private Shared Function Morph(a As Byte(), w As Integer, h As Integer, dilate As Boolean) As Byte()
        Dim o(a.Length - 1) As Byte
        For y As Integer = 0 To h - 1
            For x As Integer = 0 To w - 1
                Dim hit As Boolean = Not dilate
                For j As Integer = Math.Max(0, y - 1) To Math.Min(h - 1, y + 1)
                    For i As Integer = Math.Max(0, x - 1) To Math.Min(w - 1, x + 1)
                        If dilate AndAlso a(j * w + i) <> 0 Then hit = True
                        If Not dilate AndAlso a(j * w + i) = 0 Then hit = False
                    Next
                Next
                o(y * w + x) = If(hit, CByte(255), CByte(0))
            Next
        Next
        Return o
    End Function
    ''' <summary>Binary closing with a 3x3 square: n dilations, then n erosions (edges repeat).</summary>
    Public Shared Sub MimClose(SrcImageBufId As MIL_ID, DestImageBufId As MIL_ID, NbIteration As Long, ProcMode As Long)
        Dim s As MilBuf = [Get](Of MilBuf)(SrcImageBufId, "MimClose"), d As MilBuf = [Get](Of MilBuf)(DestImageBufId, "MimClose")
        If ProcMode <> 4096 Then Throw New MILException("MimClose: only M_BINARY")
        Dim a As Byte() = s.Read()
        For n As Integer = 1 To CInt(NbIteration) : a = Morph(a, s.W, s.H, True) : Next
        For n As Integer = 1 To CInt(NbIteration) : a = Morph(a, s.W, s.H, False) : Next
        d.Write(a, s.W, s.H)
    End Sub

    Public Shared Sub MimAllocResult(SysId As MIL_ID, NbEntries As Long, ResultType As Long, ByRef ImResultIdPtr As MIL_ID)
        [Get](Of MilSys)(SysId, "MimAllocResult")
        Dim r As New MilImResult
        If (ResultType And &HFFFFL) = &H4000 Then
            r.IsProj = True
        ElseIf ResultType <> 4096 Then
            Throw New MILException("MimAllocResult: result type not supported")
        End If
        ImResultIdPtr = Add(r, SysId)
    End Sub
    Public Shared Sub MimFree(ImResultId As MIL_ID)
        Free(Of MilImResult)(ImResultId, "MimFree")
    End Sub

    ''' <summary>Angle 90: one sum per row; angle 0: one sum per column.</summary>
    Public Shared Sub MimProject(SrcImageBufId As MIL_ID, DestImResultId As MIL_ID, ProjAngle As Double)
        Dim s As MilBuf = [Get](Of MilBuf)(SrcImageBufId, "MimProject"), r As MilImResult = [Get](Of MilImResult)(DestImResultId, "MimProject")
        If Not r.IsProj Then Throw New MILException("MimProject: not a projection result")
        Dim a As Byte() = s.Read(), byRow As Boolean
        If ProjAngle = 90 Then
            byRow = True
        ElseIf ProjAngle <> 0 Then
            Throw New MILException("MimProject: only 0 and 90 degrees")
        End If
        Dim v(If(byRow, s.H, s.W) - 1) As Double
        For y As Integer = 0 To s.H - 1
            For x As Integer = 0 To s.W - 1
                v(If(byRow, y, x)) += a(y * s.W + x)
            Next
        Next
        r.Values = v
    End Sub

    ''' <summary>M_MIN and M_MAX over the pixels in [CondLow, CondHigh] (M_IN_RANGE); both 0 when none is.</summary>
    Public Shared Sub MimStat(SrcImageBufId As MIL_ID, StatResultId As MIL_ID, StatType As Long, Condition As Long, CondLow As Double, CondHigh As Double)
        Dim s As MilBuf = [Get](Of MilBuf)(SrcImageBufId, "MimStat"), r As MilImResult = [Get](Of MilImResult)(StatResultId, "MimStat")
        If r.IsProj OrElse (StatType And Not 100663296L) <> 0 OrElse Condition <> 1 Then Throw New MILException("MimStat: not supported")
        Dim mn As Integer = 256, mx As Integer = -1
        For Each p As Byte In s.Read()
            If p >= CondLow AndAlso p <= CondHigh Then mn = Math.Min(mn, p) : mx = Math.Max(mx, p)
        Next
        If mx < 0 Then mn = 0 : mx = 0
        r.Min = mn : r.Max = mx
    End Sub

    Public Shared Sub MimGetResult(ImResultId As MIL_ID, ResultType As Long, ByRef UserArrayPtr As Object)
        Dim r As MilImResult = [Get](Of MilImResult)(ImResultId, "MimGetResult")
        Select Case ResultType And Not TypeBits
            Case 0 : If Not r.IsProj Then Throw New MILException("MimGetResult: not a projection result")
                FillOut(UserArrayPtr, r.Values)
            Case 33554432 : UserArrayPtr = SameKind(UserArrayPtr, r.Min)
            Case 67108864 : UserArrayPtr = SameKind(UserArrayPtr, r.Max)
            Case Else : Throw New MILException("MimGetResult: result type not supported")
        End Select
    End Sub

    ''' <summary>Only M_SUB_ABS (17); the two sources must have the same size.</summary>
    Public Shared Sub MimArith(Src1 As MIL_ID, Src2 As MIL_ID, DestImageBufId As MIL_ID, Operation As Long)
        Dim a As MilBuf = [Get](Of MilBuf)(Src1, "MimArith"), b As MilBuf = [Get](Of MilBuf)(Src2, "MimArith"), d As MilBuf = [Get](Of MilBuf)(DestImageBufId, "MimArith")
        If Operation <> 17 Then Throw New MILException("MimArith: operation not supported")
        If a.W <> b.W OrElse a.H <> b.H Then Throw New MILException("MimArith: sources differ in size")
        Dim pa As Byte() = a.Read(), pb As Byte() = b.Read()
        For i As Integer = 0 To pa.Length - 1
            pa(i) = CByte(Math.Abs(CInt(pa(i)) - pb(i)))
        Next
        d.Write(pa, a.W, a.H)
    End Sub
#End Region

#Region "Mblob"
    Public Shared Sub MblobAllocFeatureList(SysId As MIL_ID, ByRef FeatureListIdPtr As MIL_ID)
        [Get](Of MilSys)(SysId, "MblobAllocFeatureList")
        FeatureListIdPtr = Add(New MilBlobList, SysId)
    End Sub
    Public Shared Sub MblobSelectFeature(FeatureListId As MIL_ID, Feature As Long)
        [Get](Of MilBlobList)(FeatureListId, "MblobSelectFeature").Features.Add(Feature)
    End Sub
    Public Shared Sub MblobAllocResult(SysId As MIL_ID, ByRef BlobResIdPtr As MIL_ID)
        [Get](Of MilSys)(SysId, "MblobAllocResult")
        BlobResIdPtr = Add(New MilBlobResult, SysId)
    End Sub
    ''' <summary>Frees a feature list or a blob result.</summary>
    Public Shared Sub MblobFree(BlobId As MIL_ID)
        Free(Of MilObj)(BlobId, "MblobFree")
    End Sub

    ''' <summary>
    ''' 8-connected blobs of the non-zero pixels of the binary image. The centre of gravity is
    ''' binary (mean pixel position, pixel centres at integer coordinates); the grey image is only
    ''' checked. Blobs are numbered in raster order of their first pixel.
    ''' </summary>
    Public Shared Sub MblobCalculate(BlobIdentImageId As MIL_ID, GreyImageId As MIL_ID, FeatureListId As MIL_ID, BlobResId As MIL_ID)
        Dim b As MilBuf = [Get](Of MilBuf)(BlobIdentImageId, "MblobCalculate")
        If GreyImageId <> M_NULL Then [Get](Of MilBuf)(GreyImageId, "MblobCalculate")
        [Get](Of MilBlobList)(FeatureListId, "MblobCalculate")
        Dim r As MilBlobResult = [Get](Of MilBlobResult)(BlobResId, "MblobCalculate")
        Dim a As Byte() = b.Read(), w As Integer = b.W, h As Integer = b.H
        Dim seen(a.Length - 1) As Boolean, stack As New Stack(Of Integer), blobs As New List(Of Blob)
        For i As Integer = 0 To a.Length - 1
            If a(i) = 0 OrElse seen(i) Then Continue For
            Dim bl As New Blob
            seen(i) = True : stack.Push(i)
            While stack.Count > 0
                Dim p As Integer = stack.Pop(), x As Integer = p Mod w, y As Integer = p \ w
                bl.N += 1 : bl.SumX += x : bl.SumY += y
                bl.X0 = Math.Min(bl.X0, x) : bl.X1 = Math.Max(bl.X1, x) : bl.Y0 = Math.Min(bl.Y0, y) : bl.Y1 = Math.Max(bl.Y1, y)
                For j As Integer = Math.Max(0, y - 1) To Math.Min(h - 1, y + 1)
                    For k As Integer = Math.Max(0, x - 1) To Math.Min(w - 1, x + 1)
                        Dim q As Integer = j * w + k
                        If a(q) <> 0 AndAlso Not seen(q) Then seen(q) = True : stack.Push(q)
                    Next
                Next
            End While
            blobs.Add(bl)
        Next
        r.Blobs = blobs
    End Sub

    ''' <summary>Only M_EXCLUDE (2) on centre X (34) / Y (35), with M_IN_RANGE (1) or M_OUT_RANGE (2).</summary>
    Public Shared Sub MblobSelect(BlobResId As MIL_ID, Operation As Long, Feature As Long, Condition As Long, CondLow As Double, CondHigh As Double)
        Dim r As MilBlobResult = [Get](Of MilBlobResult)(BlobResId, "MblobSelect")
        If Operation <> 2 OrElse (Feature <> 34 AndAlso Feature <> 35) OrElse (Condition <> 1 AndAlso Condition <> 2) Then
            Throw New MILException("MblobSelect: selection not supported")
        End If
        For Each bl As Blob In r.Blobs
            Dim v As Double = If(Feature = 34, bl.CX, bl.CY)
            Dim inside As Boolean = v >= CondLow AndAlso v <= CondHigh
            If inside = (Condition = 1) Then bl.Included = False
        Next
    End Sub
    Public Shared Sub MblobGetNumber(BlobResId As MIL_ID, ByRef CountVarPtr As Object)
        Dim n As Integer = 0
        For Each bl As Blob In [Get](Of MilBlobResult)(BlobResId, "MblobGetNumber").Blobs
            If bl.Included Then n += 1
        Next
        CountVarPtr = SameKind(CountVarPtr, n)
    End Sub
    ''' <summary>Centre X (34) or Y (35) of the included blobs.</summary>
    Public Shared Sub MblobGetResult(BlobResId As MIL_ID, Feature As Long, ByRef TargetArrayPtr As Object)
        Dim r As MilBlobResult = [Get](Of MilBlobResult)(BlobResId, "MblobGetResult")
        If Feature <> 34 AndAlso Feature <> 35 Then Throw New MILException("MblobGetResult: feature not supported")
        Dim v As New List(Of Double)
        For Each bl As Blob In r.Blobs
            If bl.Included Then v.Add(If(Feature = 34, bl.CX, bl.CY))
        Next
        FillOut(TargetArrayPtr, v)
    End Sub
    Public Shared Sub MblobDraw(GraphContId As MIL_ID, BlobResId As MIL_ID, DestImageBufId As MIL_ID, Operation As Long, Label As Long, ControlFlag As Long)
    End Sub
#End Region

#Region "Mocr"
    Public Shared Sub MocrRestoreFont(FileName As String, Operation As Long, SysId As MIL_ID, ByRef ContextOcrIdPtr As MIL_ID)
        [Get](Of MilSys)(SysId, "MocrRestoreFont")
        If Operation <> 16 Then Throw New MILException("MocrRestoreFont: only M_RESTORE")
        If Not File.Exists(FileName) Then Throw New MILException("MocrRestoreFont: file not found: " & FileName)
        Dim lines As String() = File.ReadAllLines(FileName), o As New MilOcr, i As Integer = 0
        Dim bad As New MILException("MocrRestoreFont: not a stand-in font file: " & FileName)
        While i < lines.Length AndAlso lines(i).Trim() = "" : i += 1 : End While
        If i >= lines.Length OrElse lines(i).Trim() <> "MIL-STANDIN-FONT" Then Throw bad
        i += 1
        While i < lines.Length
            Dim ln As String = lines(i).TrimEnd() : i += 1
            If ln.Trim() = "" Then Continue While
            If ln.StartsWith("CHAR ") AndAlso ln.Length >= 6 Then
                If o.SizeX < 1 OrElse o.SizeY < 1 OrElse i + o.SizeY > lines.Length Then Throw bad
                Dim g As New Glyph With {.Ch = ln(5), .X0 = Integer.MaxValue, .Y0 = Integer.MaxValue, .X1 = -1, .Y1 = -1}
                ReDim g.Cells(o.SizeX - 1, o.SizeY - 1)
                For y As Integer = 0 To o.SizeY - 1
                    Dim row As String = lines(i + y)
                    For x As Integer = 0 To Math.Min(o.SizeX, row.Length) - 1
                        If row(x) = "#"c Then
                            g.Cells(x, y) = True : g.HasInk = True
                            g.X0 = Math.Min(g.X0, x) : g.X1 = Math.Max(g.X1, x) : g.Y0 = Math.Min(g.Y0, y) : g.Y1 = Math.Max(g.Y1, y)
                        End If
                    Next
                Next
                i += o.SizeY
                o.Glyphs.Add(g)
            Else
                Dim f As String() = ln.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim n As Integer
                If f.Length <> 2 OrElse Not Integer.TryParse(f(1), n) OrElse n < 1 Then Throw bad
                Select Case f(0)
                    Case "CHAR_SIZE_X" : o.SizeX = n
                    Case "CHAR_SIZE_Y" : o.SizeY = n
                    Case "STRING_SIZE" : o.StringSizeMax = n : o.StringSize = n
                    Case Else : Throw bad
                End Select
            End If
        End While
        If o.StringSizeMax < 1 OrElse o.SizeX < 1 OrElse o.SizeY < 1 Then Throw bad
        o.Constraints = New String(o.StringSizeMax - 1) {}
        For k As Integer = 0 To o.StringSizeMax - 1 : o.Constraints(k) = "" : Next
        ContextOcrIdPtr = Add(o, SysId)
    End Sub

    ''' <summary>Writes the font in the stand-in's text format.</summary>
    Public Shared Sub MocrSaveFont(FileName As String, Operation As Long, ContextOcrId As MIL_ID)
        Dim o As MilOcr = [Get](Of MilOcr)(ContextOcrId, "MocrSaveFont"), sb As New StringBuilder
        sb.AppendLine("MIL-STANDIN-FONT").AppendLine("CHAR_SIZE_X " & o.SizeX).AppendLine("CHAR_SIZE_Y " & o.SizeY).AppendLine("STRING_SIZE " & o.StringSizeMax)
        For Each g As Glyph In o.Glyphs
            sb.AppendLine("CHAR " & g.Ch)
            For y As Integer = 0 To o.SizeY - 1
                For x As Integer = 0 To o.SizeX - 1 : sb.Append(If(g.Cells(x, y), "#"c, "."c)) : Next
                sb.AppendLine()
            Next
        Next
        File.WriteAllText(FileName, sb.ToString())
    End Sub
    ''' <summary>Plain: checks the id, imports nothing.</summary>
    Public Shared Sub MocrImportFont(FileName As String, FileFormat As Long, Operation As Long, CharListPtr As String, ContextOcrId As MIL_ID)
        [Get](Of MilOcr)(ContextOcrId, "MocrImportFont")
    End Sub
    ''' <summary>Plain: checks the ids, calibrates nothing.</summary>
    Public Shared Sub MocrCalibrateFont(ImageBufId As MIL_ID, ContextOcrId As MIL_ID, SampleString As String, CharSizeXMin As Double, CharSizeXMax As Double, CharSizeXStep As Double, CharSizeYMin As Double, CharSizeYMax As Double, CharSizeYStep As Double, OperationFlag As Long)
        [Get](Of MilBuf)(ImageBufId, "MocrCalibrateFont") : [Get](Of MilOcr)(ContextOcrId, "MocrCalibrateFont")
    End Sub
    Public Shared Sub MocrPreprocess(ContextOcrId As MIL_ID, ControlFlag As Long)
        [Get](Of MilOcr)(ContextOcrId, "MocrPreprocess")
    End Sub
    Public Shared Sub MocrAllocResult(SysId As MIL_ID, InitFlag As Long, ByRef OcrResultIdPtr As MIL_ID)
        [Get](Of MilSys)(SysId, "MocrAllocResult")
        OcrResultIdPtr = Add(New MilOcrResult, SysId)
    End Sub
    ''' <summary>Frees a font context or a result.</summary>
    Public Shared Sub MocrFree(OcrId As MIL_ID)
        Free(Of MilObj)(OcrId, "MocrFree")
    End Sub

    Public Shared Sub MocrControl(OcrId As MIL_ID, ControlType As Long, ControlValue As Double)
        Dim obj As MilObj = [Get](Of MilObj)(OcrId, "MocrControl")
        If TypeOf obj Is MilOcrResult AndAlso ControlType = 256 Then Return     ' M_SELECT_LINE: all strings are always returned
        Dim o As MilOcr = [Get](Of MilOcr)(OcrId, "MocrControl"), base As Long = ControlType And Not TypeBits
        If base = 74 AndAlso ControlValue >= 1 Then
            o.StringNumber = CInt(ControlValue)
        ElseIf base = M_STRING_SIZE AndAlso ControlValue >= 1 AndAlso ControlValue <= o.StringSizeMax Then
            o.StringSize = CInt(ControlValue)
        ElseIf base >= 32768 AndAlso base < 32768 + o.StringSizeMax AndAlso ControlValue = M_ANY Then
            o.Constraints(CInt(base - 32768)) = ""
        Else
            Throw New MILException("MocrControl: control " & ControlType & " = " & ControlValue & " not supported")
        End If
    End Sub

    ''' <summary>Restricts a character position to ValidChars (empty = any character of the font).</summary>
    Public Shared Sub MocrSetConstraint(ContextOcrId As MIL_ID, CharPos As Long, CharType As Long, ValidChars As String)
        Dim o As MilOcr = [Get](Of MilOcr)(ContextOcrId, "MocrSetConstraint")
        If CharPos < 0 OrElse CharPos >= o.StringSizeMax OrElse CharType <> M_ANY Then Throw New MILException("MocrSetConstraint: not supported")
        o.Constraints(CInt(CharPos)) = If(ValidChars, "")
    End Sub

    Public Shared Sub MocrInquire(ContextOcrId As MIL_ID, InquireType As Long, ByRef UserVarPtr As Object)
        Dim o As MilOcr = [Get](Of MilOcr)(ContextOcrId, "MocrInquire"), base As Long = InquireType And Not TypeBits
        Select Case base
            Case 62 : UserVarPtr = SameKind(UserVarPtr, o.StringSizeMax)
            Case M_STRING_SIZE : UserVarPtr = SameKind(UserVarPtr, o.StringSize)
            Case 27 : UserVarPtr = SameKind(UserVarPtr, o.SizeX)
            Case 28 : UserVarPtr = SameKind(UserVarPtr, o.SizeY)
            Case 47 : UserVarPtr = SameKind(UserVarPtr, o.Glyphs.Count)
            Case 42
                Dim s As New StringBuilder
                For Each g As Glyph In o.Glyphs : s.Append(g.Ch) : Next
                TextOut(UserVarPtr, s.ToString())
            Case 67108864 To 67108864 + o.StringSizeMax - 1
                TextOut(UserVarPtr, o.Constraints(CInt(base - 67108864)))
            Case Else : Throw New MILException("MocrInquire: inquiry " & InquireType & " not supported")
        End Select
    End Sub

    ''' <summary>% of the glyph's ink-box cells matched by the character box resampled onto them, times the square root of the aspect-ratio agreement.</summary>
    Private Shared Function GlyphScore(ink As Boolean(), w As Integer, bx0 As Integer, by0 As Integer, bw As Integer, bh As Integer, g As Glyph) As Double
        Dim tw As Integer = g.X1 - g.X0 + 1, th As Integer = g.Y1 - g.Y0 + 1, same As Integer = 0
        For cy As Integer = 0 To th - 1
            Dim iy0 As Integer = by0 + cy * bh \ th, iy1 As Integer = Math.Max(iy0, by0 + (cy + 1) * bh \ th - 1)
            For cx As Integer = 0 To tw - 1
                Dim ix0 As Integer = bx0 + cx * bw \ tw, ix1 As Integer = Math.Max(ix0, bx0 + (cx + 1) * bw \ tw - 1)
                Dim n As Integer = 0
                For y As Integer = iy0 To iy1
                    For x As Integer = ix0 To ix1
                        If ink(y * w + x) Then n += 1
                    Next
                Next
                If (2 * n >= (iy1 - iy0 + 1) * (ix1 - ix0 + 1)) = g.Cells(g.X0 + cx, g.Y0 + cy) Then same += 1
            Next
        Next
        Dim ra As Double = bw / bh, rb As Double = tw / th
        Return 100.0 * same / (tw * th) * Math.Sqrt(Math.Min(ra, rb) / Math.Max(ra, rb))
    End Function

    ''' <summary>
    ''' Thresholds at the midpoint of the image's min and max (ink = darker), takes the
    ''' M_STRING_NUMBER row bands with the most ink (reported top to bottom), splits each band into
    ''' characters at ink-free columns and matches each against the glyphs its position allows. A
    ''' band whose character count differs from the string size gives no string.
    ''' </summary>
    Public Shared Sub MocrReadString(ImageBufId As MIL_ID, ContextOcrId As MIL_ID, OcrResultId As MIL_ID)
        Dim b As MilBuf = [Get](Of MilBuf)(ImageBufId, "MocrReadString"), o As MilOcr = [Get](Of MilOcr)(ContextOcrId, "MocrReadString")
        Dim r As MilOcrResult = [Get](Of MilOcrResult)(OcrResultId, "MocrReadString")
        r.Strings.Clear() : r.Scores.Clear() : r.PosX.Clear() : r.PosY.Clear()
        Dim a As Byte() = b.Read(), w As Integer = b.W, h As Integer = b.H, mn As Integer = 255, mx As Integer = 0
        For Each p As Byte In a : mn = Math.Min(mn, p) : mx = Math.Max(mx, p) : Next
        If mx - mn < 16 Then Return
        Dim thr As Double = (mn + mx) / 2.0, ink(a.Length - 1) As Boolean, rowInk(h - 1) As Integer
        For i As Integer = 0 To a.Length - 1
            ink(i) = a(i) < thr
            If ink(i) Then rowInk(i \ w) += 1
        Next
        Dim bands As New List(Of Integer())          ' {top, bottom, ink}
        Dim y0 As Integer = -1
        For y As Integer = 0 To h
            If y < h AndAlso rowInk(y) > 0 Then
                If y0 < 0 Then y0 = y
            ElseIf y0 >= 0 Then
                Dim s As Integer = 0
                For k As Integer = y0 To y - 1 : s += rowInk(k) : Next
                bands.Add(New Integer() {y0, y - 1, s}) : y0 = -1
            End If
        Next
        bands.Sort(Function(p, q) q(2).CompareTo(p(2)))
        If bands.Count > o.StringNumber Then bands.RemoveRange(o.StringNumber, bands.Count - o.StringNumber)
        bands.Sort(Function(p, q) p(0).CompareTo(q(0)))
        For Each band As Integer() In bands
            Dim boxes As New List(Of Integer())      ' {x0, y0, x1, y1}
            Dim x0 As Integer = -1
            For x As Integer = 0 To w
                Dim has As Boolean = False
                If x < w Then
                    For y As Integer = band(0) To band(1)
                        If ink(y * w + x) Then has = True : Exit For
                    Next
                End If
                If has Then
                    If x0 < 0 Then x0 = x
                ElseIf x0 >= 0 Then
                    Dim t As Integer = band(1), bt As Integer = band(0)
                    For y As Integer = band(0) To band(1)
                        For k As Integer = x0 To x - 1
                            If ink(y * w + k) Then t = Math.Min(t, y) : bt = Math.Max(bt, y)
                        Next
                    Next
                    boxes.Add(New Integer() {x0, t, x - 1, bt}) : x0 = -1
                End If
            Next
            If boxes.Count <> o.StringSize Then Continue For
            Dim text As New StringBuilder
            For i As Integer = 0 To boxes.Count - 1
                Dim bx As Integer() = boxes(i), best As Double = -1, bestCh As Char = " "c
                For Each g As Glyph In o.Glyphs
                    If Not g.HasInk OrElse (o.Constraints(i) <> "" AndAlso o.Constraints(i).IndexOf(g.Ch) < 0) Then Continue For
                    Dim sc As Double = GlyphScore(ink, w, bx(0), bx(1), bx(2) - bx(0) + 1, bx(3) - bx(1) + 1, g)
                    If sc > best Then best = sc : bestCh = g.Ch
                Next
                text.Append(bestCh)
                r.Scores.Add(Math.Max(0, best))
                r.PosX.Add((bx(0) + bx(2)) / 2.0) : r.PosY.Add((bx(1) + bx(3)) / 2.0)
            Next
            r.Strings.Add(text.ToString())
        Next
    End Sub

    ''' <summary>
    ''' 3 = M_STRING: the strings read, top to bottom, separated by one space; 5 = M_CHAR_SCORE,
    ''' 6/7 = M_CHAR_POSITION_X/Y (character box centres relative to the image read): one value per
    ''' character of all strings in order; 5120 = M_STRING_SCORE: mean of the character scores.
    ''' </summary>
    Public Shared Sub MocrGetResult(OcrResultId As MIL_ID, ResultType As Long, ByRef ResultArrayPtr As Object)
        Dim r As MilOcrResult = [Get](Of MilOcrResult)(OcrResultId, "MocrGetResult")
        Select Case ResultType
            Case 3 : TextOut(ResultArrayPtr, String.Join(" ", r.Strings))
            Case 5 : FillOut(ResultArrayPtr, r.Scores)
            Case 6 : FillOut(ResultArrayPtr, r.PosX)
            Case 7 : FillOut(ResultArrayPtr, r.PosY)
            Case 5120
                Dim s As Double = 0
                For Each v As Double In r.Scores : s += v : Next
                ResultArrayPtr = SameKind(ResultArrayPtr, If(r.Scores.Count > 0, s / r.Scores.Count, 0))
            Case Else : Throw New MILException("MocrGetResult: result type not supported")
        End Select
    End Sub
    Public Shared Sub MocrDraw(GraphContId As MIL_ID, ContextOcrId As MIL_ID, DestImageBufId As MIL_ID, Operation As Long, Index As Long, CharListPtr As String, ControlFlag As Long)
    End Sub
#End Region

#Region "Mmod"
    Public Shared Sub MmodRestore(FileName As String, SysId As MIL_ID, ControlFlag As Long, ByRef ContextIdPtr As MIL_ID)
        [Get](Of MilSys)(SysId, "MmodRestore")
        Dim w, h As Integer, px As Byte() = LoadGrey(FileName, w, h)
        ContextIdPtr = Add(New MilModel With {.Img = New Plane(px, w, h)}, SysId)
    End Sub
    Public Shared Sub MmodPreprocess(ContextId As MIL_ID, ControlFlag As Long)
        [Get](Of MilModel)(ContextId, "MmodPreprocess")
    End Sub
    Public Shared Sub MmodAllocResult(SysId As MIL_ID, ResultType As Long, ByRef ResultIdPtr As MIL_ID)
        [Get](Of MilSys)(SysId, "MmodAllocResult")
        ResultIdPtr = Add(New MilModResult, SysId)
    End Sub
    ''' <summary>Frees a model context or a result.</summary>
    Public Shared Sub MmodFree(ObjectId As MIL_ID)
        Free(Of MilObj)(ObjectId, "MmodFree")
    End Sub
    Public Shared Sub MmodControl(ContextOrResultId As MIL_ID, Index As Long, ControlType As Long, ControlValue As Double)
        ' Every control type and value is ignored after the id check, so settings such as the
        ' acceptance level or the number of occurrences have no effect. MmodFind here always keeps
        ' scores of at least 70 and every non-overlapping occurrence, whereas MIL applies these
        ' controls.
        [Get](Of MilObj)(ContextOrResultId, "MmodControl")
    End Sub
    Public Shared Sub MmodDraw(GraphContId As MIL_ID, ContextOrResultId As MIL_ID, DstImageBufId As MIL_ID, Operation As Long, Index As Long, ControlFlag As Long)
    End Sub

    ''' <summary>Correlation coefficient of the model (zero-mean mz, energy mNorm) with the target at (x, y).</summary>
    Private Shared Function Ncc(t As Plane, m As Plane, mz As Double(), mNorm As Double, x As Integer, y As Integer) As Double
        Dim n As Integer = m.W * m.H
        Dim s As Double = t.Rect(t.Sum, x, y, m.W, m.H), varT As Double = t.Rect(t.Sq, x, y, m.W, m.H) - s * s / n
        If varT < 0.000001 OrElse mNorm < 0.000001 Then Return 0
        Dim cross As Double = 0
        For j As Integer = 0 To m.H - 1
            Dim tr As Integer = (y + j) * t.W + x, mr As Integer = j * m.W
            For i As Integer = 0 To m.W - 1
                cross += mz(mr + i) * t.P(tr + i)
            Next
        Next
        Return cross / Math.Sqrt(varT * mNorm)
    End Function

    ''' <summary>Score % = 100 r^2 for r &gt; 0 (r = correlation coefficient), else 0.</summary>
    Private Shared Function Score(t As Plane, m As Plane, mz As Double(), mNorm As Double, x As Integer, y As Integer) As Double
        Dim r As Double = Ncc(t, m, mz, mNorm, x, y)
        Return If(r > 0, 100 * r * r, 0)
    End Function

    Private Shared Sub ZeroMean(m As Plane, ByRef mz As Double(), ByRef mNorm As Double)
        Dim mean As Double = m.Rect(m.Sum, 0, 0, m.W, m.H) / (m.W * m.H)
        ReDim mz(m.P.Length - 1) : mNorm = 0
        For i As Integer = 0 To mz.Length - 1
            mz(i) = m.P(i) - mean : mNorm += mz(i) * mz(i)
        Next
    End Sub

    ''' <summary>Positions where the score map has a local maximum (3x3) at or above minScore.</summary>
    Private Shared Function Peaks(t As Plane, m As Plane, minScore As Double) As List(Of Occurrence)
        Dim mz As Double() = Nothing, mNorm As Double
        ZeroMean(m, mz, mNorm)
        Dim nw As Integer = t.W - m.W + 1, nh As Integer = t.H - m.H + 1, map(nw * nh - 1) As Double
        For y As Integer = 0 To nh - 1
            For x As Integer = 0 To nw - 1
                map(y * nw + x) = Score(t, m, mz, mNorm, x, y)
            Next
        Next
        Dim res As New List(Of Occurrence)
        For y As Integer = 0 To nh - 1
            For x As Integer = 0 To nw - 1
                Dim v As Double = map(y * nw + x), peak As Boolean = v >= minScore
                For j As Integer = Math.Max(0, y - 1) To Math.Min(nh - 1, y + 1)
                    For i As Integer = Math.Max(0, x - 1) To Math.Min(nw - 1, x + 1)
                        If map(j * nw + i) > v Then peak = False
                    Next
                Next
                If peak Then res.Add(New Occurrence With {.X = x, .Y = y, .Score = v})
            Next
        Next
        Return res
    End Function

    ''' <summary>
    ''' Normalized cross-correlation of the model over every position of the target; models of 16
    ''' pixels or more a side are searched on a 2x or 4x reduced image first and refined at full
    ''' size. Occurrences: local maxima scoring at least 70, overlapping ones (closer than half the
    ''' model size on both axes) suppressed, sorted by score descending.
    ''' </summary>
    Public Shared Sub MmodFind(ContextId As MIL_ID, TargetImageId As MIL_ID, ResultId As MIL_ID)
        Dim m As Plane = [Get](Of MilModel)(ContextId, "MmodFind").Img
        Dim b As MilBuf = [Get](Of MilBuf)(TargetImageId, "MmodFind"), r As MilModResult = [Get](Of MilModResult)(ResultId, "MmodFind")
        r.Occ = New List(Of Occurrence) : r.ModelW = m.W : r.ModelH = m.H
        If m.W > b.W OrElse m.H > b.H Then Return
        Dim t As New Plane(b.Read(), b.W, b.H), f As Integer = 1
        While f < 4 AndAlso m.W \ (f * 2) >= 8 AndAlso m.H \ (f * 2) >= 8 : f *= 2 : End While
        Dim found As List(Of Occurrence)
        If f = 1 Then
            found = Peaks(t, m, 70)
        Else
            Dim coarse As List(Of Occurrence) = Peaks(New Plane(t, f), New Plane(m, f), 25)
            coarse.Sort(Function(p, q) q.Score.CompareTo(p.Score))
            If coarse.Count > 400 Then coarse.RemoveRange(400, coarse.Count - 400)
            Dim mz As Double() = Nothing, mNorm As Double
            ZeroMean(m, mz, mNorm)
            found = New List(Of Occurrence)
            For Each c As Occurrence In coarse
                Dim best As New Occurrence With {.Score = -1}
                For y As Integer = Math.Max(0, c.Y * f - f) To Math.Min(t.H - m.H, c.Y * f + f)
                    For x As Integer = Math.Max(0, c.X * f - f) To Math.Min(t.W - m.W, c.X * f + f)
                        Dim s As Double = Score(t, m, mz, mNorm, x, y)
                        If s > best.Score Then best = New Occurrence With {.X = x, .Y = y, .Score = s}
                    Next
                Next
                If best.Score >= 70 Then found.Add(best)
            Next
        End If
        found.Sort(Function(p, q) q.Score.CompareTo(p.Score))
        For Each c As Occurrence In found
            Dim overlaps As Boolean = False
            For Each k As Occurrence In r.Occ
                If Math.Abs(k.X - c.X) * 2 < m.W AndAlso Math.Abs(k.Y - c.Y) * 2 < m.H Then overlaps = True
            Next
            If Not overlaps Then r.Occ.Add(c)
        Next
    End Sub

    ''' <summary>1009 = M_NUMBER, 13312/17408 = M_POSITION_X/Y (model centre, relative to the target), 5120 = M_SCORE.</summary>
    Public Shared Sub MmodGetResult(ResultId As MIL_ID, Index As Long, ResultType As Long, ByRef ResultArrayPtr As Object)
        Dim r As MilModResult = [Get](Of MilModResult)(ResultId, "MmodGetResult"), base As Long = ResultType And Not TypeBits
        If base = 1009 Then ResultArrayPtr = SameKind(ResultArrayPtr, r.Occ.Count) : Return
        Dim v As New List(Of Double)
        For Each c As Occurrence In r.Occ
            Select Case base
                Case 13312 : v.Add(c.X + (r.ModelW - 1) / 2.0)
                Case 17408 : v.Add(c.Y + (r.ModelH - 1) / 2.0)
                Case 5120 : v.Add(c.Score)
                Case Else : Throw New MILException("MmodGetResult: result type not supported")
            End Select
        Next
        If Index <> 1073741824 Then
            If Index < 0 OrElse Index >= v.Count Then Throw New MILException("MmodGetResult: no occurrence " & Index)
            v = v.GetRange(CInt(Index), 1)
        End If
        FillOut(ResultArrayPtr, v)
    End Sub
#End Region

#Region "Mdig (frames from image files)"
    Public Shared Sub MdigAlloc(SysId As MIL_ID, DevNum As Long, DataFormat As String, InitFlag As Long, ByRef DigIdPtr As MIL_ID)
        [Get](Of MilSys)(SysId, "MdigAlloc")
        ' DevNum, DataFormat and InitFlag are ignored. MIL opens the given camera device in that
        ' format, while here every digitizer reads the frame files.
        DigIdPtr = Add(New MilDig, SysId)
    End Sub
    Public Shared Sub MdigFree(DigId As MIL_ID)
        Free(Of MilDig)(DigId, "MdigFree")
    End Sub
    Public Shared Sub MdigControl(DigId As MIL_ID, ControlType As Long, ControlValue As Double)
        Dim d As MilDig = [Get](Of MilDig)(DigId, "MdigControl")
        Select Case ControlType
            Case 5300, 4016
            Case 4230, 4231
                If ControlValue <> 1 AndAlso ControlValue <> 4 Then Throw New MILException("MdigControl: bad grab direction")
                If ControlType = 4230 Then d.MirrorX = (ControlValue = 4) Else d.MirrorY = (ControlValue = 4)
            Case 4000
                Dim ch As Integer = Array.IndexOf(ChannelTable, CLng(ControlValue))
                If ch < 0 Then Throw New MILException("MdigControl: bad channel")
                d.Channel = ch
            Case Else : Throw New MILException("MdigControl: control " & ControlType & " not supported")
        End Select
    End Sub
    Private Shared Function CameraFile(d As MilDig) As String
        Dim dir As String = Environment.GetEnvironmentVariable("MIL_CAMERA_DIR")
        If String.IsNullOrEmpty(dir) Then Return Nothing
        Dim f As String = Path.Combine(dir, "ch" & d.Channel & ".bmp")
        Return If(File.Exists(f), f, Nothing)
    End Function
    Public Shared Sub MdigInquire(DigId As MIL_ID, InquireType As Long, ByRef UserVarPtr As Object)
        Dim d As MilDig = [Get](Of MilDig)(DigId, "MdigInquire")
        If InquireType <> 5315 Then Throw New MILException("MdigInquire: inquiry not supported")
        UserVarPtr = SameKind(UserVarPtr, If(CameraFile(d) IsNot Nothing, 1, 0))
    End Sub
    ''' <summary>Copies the channel's frame file (grey, mirrored per grab direction) into buf; with no file there is no frame and buf is unchanged.</summary>
    Private Shared Function GrabInto(d As MilDig, buf As MilBuf) As Boolean
        Dim f As String = CameraFile(d)
        If f Is Nothing Then Return False
        Dim w, h As Integer, a As Byte() = LoadGrey(f, w, h), o(a.Length - 1) As Byte
        For y As Integer = 0 To h - 1
            For x As Integer = 0 To w - 1
                o(y * w + x) = a(If(d.MirrorY, h - 1 - y, y) * w + If(d.MirrorX, w - 1 - x, x))
            Next
        Next
        buf.Write(o, w, h)
        Return True
    End Function
    Public Shared Sub MdigGrab(SrcDigId As MIL_ID, DestImageBufId As MIL_ID)
        GrabInto([Get](Of MilDig)(SrcDigId, "MdigGrab"), [Get](Of MilBuf)(DestImageBufId, "MdigGrab"))
    End Sub
    Public Shared Sub MdigGrabContinuous(SrcDigId As MIL_ID, DestImageBufId As MIL_ID)
        Dim d As MilDig = [Get](Of MilDig)(SrcDigId, "MdigGrabContinuous")
        GrabInto(d, [Get](Of MilBuf)(DestImageBufId, "MdigGrabContinuous"))
        d.Grabbing = True : d.Target = DestImageBufId
    End Sub
    ''' <summary>Stops a continuous grab; its buffer gets the latest frame.</summary>
    Public Shared Sub MdigHalt(DigId As MIL_ID)
        Dim d As MilDig = [Get](Of MilDig)(DigId, "MdigHalt")
        If d.Grabbing AndAlso Alive(d.Target) Then GrabInto(d, [Get](Of MilBuf)(d.Target, "MdigHalt"))
        d.Grabbing = False
    End Sub

    ''' <summary>
    ''' For each position Min..Max (step MaxPositionVariation, at least 1): hook(M_CHANGE, position),
    ''' grab, sharpness = sum of squared forward differences. Then hook(M_CHANGE, best) and
    ''' hook(M_ON_FOCUS, best); the result is the best position (first on a tie). With no camera
    ''' file the hook is never called and the result is -1.
    ''' </summary>
    Public Shared Sub MdigFocus(DigId As MIL_ID, DestImageBufId As MIL_ID, FocusImageBufId As Long, FocusHookPtr As MIL_FOCUS_HOOK_FUNCTION_PTR, UserDataPtr As IntPtr, MinPosition As Long, StartPosition As Long, MaxPosition As Long, MaxPositionVariation As Long, ProcMode As Long, ByRef ResultPtr As Object)
        Dim d As MilDig = [Get](Of MilDig)(DigId, "MdigFocus"), buf As MilBuf = [Get](Of MilBuf)(DestImageBufId, "MdigFocus")
        If CameraFile(d) Is Nothing Then ResultPtr = SameKind(ResultPtr, -1) : Return
        Dim best As Long = MinPosition, bestVal As Double = -1
        For p As Long = MinPosition To MaxPosition Step Math.Max(1, MaxPositionVariation)
            If FocusHookPtr IsNot Nothing Then FocusHookPtr(99, p, UserDataPtr)
            If Not GrabInto(d, buf) Then Continue For
            Dim a As Byte() = buf.Read(), s As Double = 0
            For y As Integer = 0 To buf.H - 2
                For x As Integer = 0 To buf.W - 2
                    Dim c As Integer = a(y * buf.W + x), dx As Integer = a(y * buf.W + x + 1) - c, dy As Integer = a((y + 1) * buf.W + x) - c
                    s += dx * dx + dy * dy
                Next
            Next
            If s > bestVal Then bestVal = s : best = p
        Next
        If FocusHookPtr IsNot Nothing Then FocusHookPtr(99, best, UserDataPtr) : FocusHookPtr(100, best, UserDataPtr)
        ResultPtr = SameKind(ResultPtr, best)
    End Sub
#End Region

#Region "Mdisp (no window is drawn)"
    Public Shared Sub MdispAlloc(SysId As MIL_ID, DispNum As Long, DispFormat As String, InitFlag As Long, ByRef DisplayIdPtr As MIL_ID)
        [Get](Of MilSys)(SysId, "MdispAlloc")
        DisplayIdPtr = Add(New MilDisp, SysId)
    End Sub
    ''' <summary>Frees the display and its overlay buffer.</summary>
    Public Shared Sub MdispFree(DisplayId As MIL_ID)
        Free(Of MilDisp)(DisplayId, "MdispFree")
    End Sub
    Public Shared Sub MdispSelectWindow(DisplayId As MIL_ID, ImageBufId As MIL_ID, ClientWindowHandle As IntPtr)
        Dim d As MilDisp = [Get](Of MilDisp)(DisplayId, "MdispSelectWindow")
        If ImageBufId <> M_NULL Then [Get](Of MilBuf)(ImageBufId, "MdispSelectWindow")
        ' Only the buffer id is kept and the window handle is ignored; MIL shows the selected
        ' buffer in that window.
        d.Selected = ImageBufId
    End Sub
    Private Shared Sub ShownSize(d As MilDisp, ByRef w As Integer, ByRef h As Integer)
        w = 640 : h = 480
        If d.Selected <> M_NULL AndAlso Alive(d.Selected) Then
            Dim b As MilBuf = [Get](Of MilBuf)(d.Selected, "MdispInquire")
            w = b.W : h = b.H
        End If
    End Sub
    ''' <summary>1106 = overlay buffer id (made once, the size of the selected buffer, 640 x 480 when none), 16777312 = transparent colour (0), 3113/3114 = window size (buffer size x zoom).</summary>
    Public Shared Function MdispInquire(DisplayId As MIL_ID, InquireType As Long, ByRef UserVarPtr As Object) As Long
        Dim d As MilDisp = [Get](Of MilDisp)(DisplayId, "MdispInquire"), w, h As Integer, v As Long
        ShownSize(d, w, h)
        Select Case InquireType
            Case 1106
                SyncLock Gate
                    If d.Overlay = M_NULL OrElse Not Alive(d.Overlay) Then
                        Dim b As New MilBuf With {.W = w, .H = h, .RootW = w}
                        ReDim b.Root(w * h - 1)
                        d.Overlay = Add(b, DisplayId)
                    End If
                End SyncLock
                v = d.Overlay.Value
            Case 16777312 : v = 0
            Case 3113 : v = CLng(Math.Round(w * d.ZoomX))
            Case 3114 : v = CLng(Math.Round(h * d.ZoomY))
            Case Else : Throw New MILException("MdispInquire: inquiry not supported")
        End Select
        UserVarPtr = SameKind(UserVarPtr, v)
        Return v
    End Function
    Public Shared Sub MdispZoom(DisplayId As MIL_ID, XFactor As Double, YFactor As Double)
        Dim d As MilDisp = [Get](Of MilDisp)(DisplayId, "MdispZoom")
        ' The factors are only stored, where they scale the window size MdispInquire reports. MIL
        ' also redraws the display at the new zoom.
        d.ZoomX = XFactor : d.ZoomY = YFactor
    End Sub
    Public Shared Sub MdispPan(DisplayId As MIL_ID, XOffset As Double, YOffset As Double)
        ' The offsets are ignored here; MIL pans the displayed image by them.
        [Get](Of MilDisp)(DisplayId, "MdispPan")
    End Sub
    ''' <summary>10006 = clear the overlay to the transparent colour; others accepted.</summary>
    Public Shared Sub MdispControl(DisplayId As MIL_ID, ControlType As Long, ControlValue As Double)
        Dim d As MilDisp = [Get](Of MilDisp)(DisplayId, "MdispControl")
        If ControlType = 10006 AndAlso d.Overlay <> M_NULL AndAlso Alive(d.Overlay) Then MbufClear(d.Overlay, 0)
    End Sub
#End Region

#Region "Mgra (draws nothing)"
    Public Shared Sub MgraAlloc(SysId As MIL_ID, ByRef GraphContIdPtr As MIL_ID)
        [Get](Of MilSys)(SysId, "MgraAlloc")
        GraphContIdPtr = Add(New MilGra, SysId)
    End Sub
    Public Shared Sub MgraFree(GraphContId As MIL_ID)
        Free(Of MilGra)(GraphContId, "MgraFree")
    End Sub
    Public Shared Sub MgraControl(GraphContId As MIL_ID, ControlType As Long, ControlValue As Double)
    End Sub
    Public Shared Sub MgraColor(GraphContId As MIL_ID, ForegroundColor As Double)
    End Sub
    Public Shared Sub MgraRect(GraphContId As MIL_ID, DestImageBufId As MIL_ID, XStart As Double, YStart As Double, XEnd As Double, YEnd As Double)
    End Sub
    Public Shared Sub MgraLine(GraphContId As MIL_ID, DestImageBufId As MIL_ID, XStart As Double, YStart As Double, XEnd As Double, YEnd As Double)
    End Sub
    Public Shared Sub MgraLines(GraphContId As MIL_ID, DestImageBufId As MIL_ID, NumberOfLines As Long, XStart As Double(), YStart As Double(), XEnd As Double(), YEnd As Double(), ControlFlag As Long)
    End Sub
    Public Shared Sub MgraArc(GraphContId As MIL_ID, DestImageBufId As MIL_ID, XCenter As Double, YCenter As Double, XRad As Double, YRad As Double, StartAngle As Double, EndAngle As Double)
    End Sub
#End Region
End Class
