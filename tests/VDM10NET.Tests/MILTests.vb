' The imaging jobs, through clsmyMIL as the program uses it, on images and files the tests make.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' Helpers shared by the MIL test classes: throwaway folders, 8-bit grey images held as Byte(x, y)
''' arrays with the column as the first index, BMP writing and single-pixel reads.
''' </summary>
Friend Module MilTestKit
    Function NewDir() As String
        ' A GUID in "N" form (32 hex digits, no dashes) makes each folder unique under the temp
        ' path, so tests never share files.
        Dim d As String = Path.Combine(Path.GetTempPath(), "vdm-mil-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    Sub DeleteDir(ByVal d As String)
        ' Only IOException is caught, so a file still held open leaves the folder behind rather
        ' than failing Dispose; other exceptions still propagate.
        Try
            Directory.Delete(d, True)
        Catch ex As IOException
        End Try
    End Sub

    ' A fresh MIL as Initialize makes it; the licence is set by each test itself.
    Sub StartMIL()
        ' Both globals are replaced on every call, with the settings object created before the MIL
        ' object, so no state from an earlier test's objects carries over.
        gVSettings = New clsVideoSettings
        gMIL = New clsmyMIL
        gMIL.InitLiteControls("")
        ' The test stops here if InitLiteControls left Present false, before any image job runs.
        Assert.True(gMIL.Present)
    End Sub

    Function Canvas(ByVal bg As Byte, Optional ByVal w As Integer = 640, Optional ByVal h As Integer = 480) As Byte(,)
        ' Bounds are (w - 1, h - 1), so the default canvas has x 0..639 and y 0..479.
        Dim img(w - 1, h - 1) As Byte
        Fill(img, 0, 0, w, h, bg)
        Return img
    End Function

    Sub Fill(ByVal img As Byte(,), ByVal x0 As Integer, ByVal y0 As Integer, ByVal w As Integer, ByVal h As Integer, ByVal v As Byte)
        ' Bounds are inclusive: Fill(img, 100, 239, 440, 4, v) covers x 100..539 and y 239..242.
        ' Nothing is clipped, so a rectangle past the array edge throws IndexOutOfRangeException.
        For y As Integer = y0 To y0 + h - 1
            For x As Integer = x0 To x0 + w - 1
                img(x, y) = v
            Next
        Next
    End Sub

    ' Saved as a 24-bit BMP with R = G = B.
    Sub SaveBmp(ByVal file As String, ByVal img As Byte(,))
        Dim w As Integer = img.GetLength(0), h As Integer = img.GetLength(1)
        Using bmp As New Bitmap(w, h, PixelFormat.Format24bppRgb)
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb)
            ' The buffer is one full stride, which GDI+ pads to a multiple of 4 bytes. Only the
            ' first 3 * w bytes are rewritten per row, so any padding stays zero; at width 640 the
            ' stride is exactly 1920.
            Dim row(bd.Stride - 1) As Byte
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    ' The grey byte goes into all three channels of each triple, so reading any
                    ' one channel back gives the original value.
                    row(3 * x) = img(x, y) : row(3 * x + 1) = img(x, y) : row(3 * x + 2) = img(x, y)
                Next
                ' Row y is copied whole to Scan0 + y * Stride, so array row y lands on bitmap row
                ' y.
                Marshal.Copy(row, 0, IntPtr.Add(bd.Scan0, y * bd.Stride), bd.Stride)
            Next
            ' UnlockBits has to come before Save so the bytes written through Scan0 are part of
            ' the bitmap that is saved.
            bmp.UnlockBits(bd)
            bmp.Save(file, ImageFormat.Bmp)
        End Using
    End Sub

    Function GreyAt(ByVal file As String, ByVal x As Integer, ByVal y As Integer) As Integer
        Using bmp As New Bitmap(file)
            ' Only red is read; the files SaveBmp writes carry the same value in all three
            ' channels.
            Return bmp.GetPixel(x, y).R
        End Using
    End Function

    ' Grey 100 with a bright horizontal line: rows 240-241 at 220, rows 239 and 242 at 150, x 100..539.
    Function LineImage() As Byte(,)
        Dim img As Byte(,) = Canvas(100)
        ' The 4-row band at 150 is drawn first and its middle two rows are then overwritten with
        ' 220. Swapping the two calls would leave a plain 150 band.
        Fill(img, 100, 239, 440, 4, 150)
        Fill(img, 100, 240, 440, 2, 220)
        Return img
    End Function

    Sub Paste(ByVal img As Byte(,), ByVal part As Byte(,), ByVal x0 As Integer, ByVal y0 As Integer)
        For y As Integer = 0 To part.GetLength(1) - 1
            For x As Integer = 0 To part.GetLength(0) - 1
                img(x0 + x, y0 + y) = part(x, y)
            Next
        Next
    End Sub

    Function NewROI(ByVal x As Integer, ByVal y As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As ROI
        ' Corners are set exactly as given, neither ordered nor clamped, so tests can pass
        ' reversed or out-of-image corners to the code under test.
        Return New ROI With {.X = x, .Y = y, .X2 = x2, .Y2 = y2}
    End Function

    ' The glyphs of the test font, 5 x 7; written at 4 pixels a cell, 2 cells apart.
    ReadOnly Glyphs As New Dictionary(Of Char, String()) From {
        {"A"c, {".###.", "#...#", "#...#", "#####", "#...#", "#...#", "#...#"}},
        {"B"c, {"####.", "#...#", "#...#", "####.", "#...#", "#...#", "####."}},
        {"C"c, {".####", "#....", "#....", "#....", "#....", "#....", ".####"}},
        {"1"c, {"..#..", ".##..", "..#..", "..#..", "..#..", "..#..", ".###."}}}

    Sub Write(ByVal img As Byte(,), ByVal text As String, ByVal x0 As Integer, ByVal y0 As Integer)
        For i As Integer = 0 To text.Length - 1
            ' A character outside A, B, C and 1 throws KeyNotFoundException.
            Dim rows As String() = Glyphs(text(i))
            For cy As Integer = 0 To 6
                For cx As Integer = 0 To 4
                    ' Each set cell becomes a 4 x 4 block of 30 at x0 + i * 28 + cx * 4, so a
                    ' glyph is 20 pixels wide and 28 tall with an 8-pixel gap. For "AB1C" at x0 =
                    ' 100, the first glyph spans x 100..119 and the last spans 184..203.
                    If rows(cy)(cx) = "#"c Then Fill(img, x0 + i * 28 + cx * 4, y0 + cy * 4, 4, 4, 30)
                Next
            Next
        Next
    End Sub

    ' The test font in the MIL stand-in's text format.
    Function FontFile(ByVal dir As String) As String
        ' The header gives the 5 x 7 cell and a string length of 4; each glyph follows as a "CHAR
        ' k" line and then its seven pattern rows.
        Dim font As New List(Of String) From {"MIL-STANDIN-FONT", "CHAR_SIZE_X 5", "CHAR_SIZE_Y 7", "STRING_SIZE 4"}
        For Each g As KeyValuePair(Of Char, String()) In Glyphs
            font.Add("CHAR " & g.Key)
            font.AddRange(g.Value)
        Next
        Dim f As String = Path.Combine(dir, "test.mfo")
        File.WriteAllLines(f, font)
        Return f
    End Function

    ' A 40 x 40 model: an L-shaped bar and a disc on dark grey.
    Function Model() As Byte(,)
        ' Canvas(60, 40, 40) fills a 40 x 40 model with background 60, the same grey the search
        ' image uses.
        Dim m As Byte(,) = Canvas(60, 40, 40)
        For y As Integer = 0 To 39
            For x As Integer = 0 To 39
                ' Inclusive bounds: the upright arm is x 5..12, y 5..34 and the foot is x 5..34, y
                ' 27..34, both set to 220.
                If (x >= 5 AndAlso x <= 12 AndAlso y >= 5 AndAlso y <= 34) OrElse (y >= 27 AndAlso y <= 34 AndAlso x >= 5 AndAlso x <= 34) Then m(x, y) = 220
                ' Points with squared distance under 36 from (26, 12) form a disc just under
                ' radius 6, spanning x 21..31 and y 7..17, set to 140.
                If (x - 26) ^ 2 + (y - 12) ^ 2 < 36 Then m(x, y) = 140
            Next
        Next
        Return m
    End Function
End Module

''' <summary>
''' The class implements IDisposable, and Dispose deletes the Work folder after each test.
''' </summary>
Public Class MILImageTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance makes its own folder through NewDir when it is constructed.
    ''' </summary>
    Private ReadOnly Work As String = NewDir()

    Public Sub Dispose() Implements IDisposable.Dispose
        ' gMIL is a shared global, so the test that used it releases it here; the check covers the
        ' case where no gMIL has been created.
        If gMIL IsNot Nothing Then gMIL.Dispose()
        DeleteDir(Work)
    End Sub

    <Fact>
    Public Sub LoadImageThenSaveImageKeepsThePixels()
        StartMIL()
        Dim img As Byte(,) = Canvas(0)
        For y As Integer = 0 To 479
            For x As Integer = 0 To 639
                ' (x + 2y) mod 256 ties each value to its position: (17, 33) holds 83, (300, 471)
                ' holds 1242 mod 256 = 218, and (639, 479) holds 1597 mod 256 = 61.
                img(x, y) = CByte((x + 2 * y) Mod 256)
            Next
        Next
        Dim src As String = Path.Combine(Work, "in.bmp"), still As String = Path.Combine(Work, "still.bmp"), live As String = Path.Combine(Work, "live.bmp")
        SaveBmp(src, img)
        gMIL.LoadImage(src)
        gMIL.SaveImage(still, gMIL.ImgBufStill)
        Using bmp As New Bitmap(still)
            ' The still buffer is expected to save as an 8-bit indexed bitmap of the loaded size,
            ' although the file read was 24-bit.
            Assert.Equal(PixelFormat.Format8bppIndexed, bmp.PixelFormat)
            Assert.Equal(New Size(640, 480), bmp.Size)
        End Using
        For Each p As Point In {New Point(0, 0), New Point(639, 0), New Point(17, 33), New Point(300, 471), New Point(639, 479)}
            ' Corners plus two inner points catch a flip or transpose as well as wrong values; for
            ' example, (639, 0) must read 127, not 0.
            Assert.Equal(CInt(img(p.X, p.Y)), GreyAt(still, p.X, p.Y))
        Next
        ' With no buffer given the live buffer is saved; nothing was grabbed, so it is black.
        gMIL.SaveImage(live)
        Assert.Equal(0, GreyAt(live, 320, 240))
    End Sub

    <Fact>
    Public Sub ReadsOcrStringsWithTheTestFont()
        StartMIL()
        ' The licence is set after StartMIL, because StartMIL replaces gMIL with a fresh object.
        gMIL.VideoLicenses = clsmyMIL.LicenseEnum.ID_OCR
        Dim fontFile As String = MilTestKit.FontFile(Work), imgFile As String = Path.Combine(Work, "text.bmp")
        Dim img As Byte(,) = Canvas(200)
        ' Each text row is 28 pixels tall, so the rows occupy y 60..87, 160..187 and 300..327.
        Write(img, "AB1C", 100, 60)
        Write(img, "CA1B", 100, 160)
        Write(img, "AB1", 100, 300)
        SaveBmp(imgFile, img)
        gMIL.LoadImage(imgFile)
        gMIL.LoadFont(fontFile)
        ' LoadFont is expected to record the font path in the global settings.
        Assert.Equal(fontFile, gVSettings.LastOCRFont)
        ' The list comes back in ordinal order, with the digit before the letters.
        Assert.Equal("1ABC", gMIL.SortedCharList())

        ' One string: the first character's box spans x 100..119.
        gMIL.CurROI = NewROI(80, 40, 400, 120)
        Dim s As String = "", score As Double
        gMIL.GlobalReadString(s, score)
        Assert.Equal("AB1C", s)
        ' For doubles, the third argument of Assert.Equal is the precision in decimal places.
        Assert.Equal(100.0, score, 1)
        Assert.Equal(4, LastOCRScore.Length)
        Assert.All(LastOCRScore, Sub(v) Assert.Equal(100.0, v, 1))
        ' The first box x 100..119 has its centre at 109.5; the range allows one pixel either way.
        Assert.InRange(LastOCRXPosition, 108.5, 110.5)

        ' Two strings, top to bottom.
        gMIL.CurROI = NewROI(80, 40, 400, 220)
        s = ""
        ' Asking for "2" strings returns them joined by a single space, top row first.
        gMIL.GlobalReadStrings(s, score, "2")
        Assert.Equal("AB1C CA1B", s)
        ' Even after two strings, LastOCRScore keeps four entries and the x position still matches
        ' the first row's first character.
        Assert.Equal(4, LastOCRScore.Length)
        Assert.InRange(LastOCRXPosition, 108.5, 110.5)

        ' Three characters where the font's strings have four: no string, zero scores.
        gMIL.CurROI = NewROI(80, 280, 400, 360)
        s = ""
        gMIL.GlobalReadString(s, score)
        Assert.Equal("", s)
        ' On a failed read, the score array keeps the font's string length, with every entry zero.
        Assert.Equal({0.0, 0.0, 0.0, 0.0}, LastOCRScore)
    End Sub

    <Fact>
    Public Sub FindsTheBestModelOccurrence()
        StartMIL()
        gMIL.VideoLicenses = clsmyMIL.LicenseEnum.ModelFinder
        Dim m As Byte(,) = Model(), img As Byte(,) = Canvas(60)
        For y As Integer = 0 To 39
            For x As Integer = 0 To 39
                ' Columns 24..29 of this copy are then set back to background. That cuts through
                ' the disc (x 21..31), so this copy matches worse than the exact one.
                img(400 + x, 300 + y) = m(x, y)     ' a worse copy first: a strip of it is hidden
                If x >= 24 AndAlso x <= 29 Then img(400 + x, 300 + y) = 60
                ' The exact copy fills x 300..339 and y 200..239, so its centre is (300 + 339) / 2
                ' = 319.5 across and 219.5 down.
                img(300 + x, 200 + y) = m(x, y)     ' the exact copy, centre (319.5, 219.5)
            Next
        Next
        Dim modelFile As String = Path.Combine(Work, "part.mmf"), imgFile As String = Path.Combine(Work, "parts.bmp")
        ' The model goes in as a BMP under a .mmf name, and the test expects LoadFont to accept it
        ' as a model.
        SaveBmp(modelFile, m)
        SaveBmp(imgFile, img)
        gMIL.LoadImage(imgFile)
        gMIL.LoadFont(modelFile)

        gMIL.CurROI = NewROI(0, 0, 639, 479)
        Dim x0, y0 As Double
        ' Over the whole image, the exact copy must win with a score of at least 99.
        Assert.True(gMIL.GlobalFindModel(0, x0, y0))
        Assert.InRange(x0, 319.0, 320.0)
        Assert.InRange(y0, 219.0, 220.0)
        Assert.InRange(SavedPMScore, 99.0, 100.0)

        ' Search region (200,100)-(500,400); both copies lie within the allowed shift of the target.
        gMIL.CurROI = NewROI(200, 100, 500, 400)
        ' As the asserts bear out, the target counts from the region origin: (200 + 150, 100 +
        ' 150) = (350, 250). The copies are about 43 and 98 pixels from it, both within 200.
        TargetXPXL = 150 : TargetYPXL = 150 : MaxShiftPXL = 200
        Assert.True(gMIL.GlobalFindShiftModel(0, x0, y0))
        Assert.InRange(x0, 319.0, 320.0)
        Assert.InRange(y0, 219.0, 220.0)
        Dim best As Double = SavedPMScore
        Assert.InRange(best, 99.0, 100.0)

        ' Only the worse copy (centre 419.5, 319.5) lies within 10 pixels of the target.
        TargetXPXL = 220 : TargetYPXL = 220 : MaxShiftPXL = 10
        Assert.True(gMIL.GlobalFindShiftModel(0, x0, y0))
        Assert.InRange(x0, 419.0, 420.0)
        Assert.InRange(y0, 319.0, 320.0)
        ' The worse copy still scores at least 70 but at least one point under the best.
        Assert.InRange(SavedPMScore, 70.0, best - 1)

        ' Both within the shift again; SearchVector 1 takes the one nearest the region's corner
        ' (X, Y2), counted in the region: the exact copy.
        TargetXPXL = 150 : TargetYPXL = 150 : MaxShiftPXL = 200
        ' In region terms the corner is (0, 300). The exact copy at (119.5, 119.5) is about 216
        ' away and the worse one at (219.5, 219.5) about 234, so the exact copy is taken.
        Assert.True(gMIL.GlobalFindShiftModel(0, x0, y0, 1))
        Assert.InRange(x0, 319.0, 320.0)
        Assert.InRange(y0, 219.0, 220.0)
    End Sub

    <Fact>
    Public Sub FindsTheBlobLine()
        StartMIL()
        gMIL.VideoLicenses = clsmyMIL.LicenseEnum.IMAGE_ANALYSIS
        Dim lineFile As String = Path.Combine(Work, "line.bmp"), flatFile As String = Path.Combine(Work, "flat.bmp")
        SaveBmp(lineFile, LineImage())
        SaveBmp(flatFile, Canvas(100))
        Dim x, y As Double

        gMIL.LoadImage(lineFile)
        gMIL.CurROI = NewROI(50, 150, 589, 349)
        ' The region takes in the whole line (x 100..539, y 239..242). y must fall within a pixel
        ' of 240.5, the middle of the bright rows, and x near the line's middle at 319.5.
        Assert.True(gMIL.GlobalFindBlobLine(10, x, y))
        Assert.InRange(y, 239.5, 241.5)
        Assert.InRange(x, 300, 340)
        Assert.True(SavedPMScore >= 1)

        gMIL.LoadImage(lineFile)
        Assert.True(gMIL.GlobalFindBlobLine2(10, x, y))
        Assert.InRange(y, 239.5, 241.5)

        ' Reference without the line, then the image with it: the difference is the line.
        gMIL.LoadImage(flatFile)
        ' The flat image becomes the reference, and the line image loaded next is then searched
        ' against it.
        gMIL.GlobalBlobSetRefImage()
        gMIL.LoadImage(lineFile)
        ' Resetting y keeps a value left from the previous call from passing the range check.
        y = 0
        Assert.True(gMIL.GlobalFindBlobLine3(10, x, y))
        Assert.InRange(y, 239.5, 241.5)
    End Sub

    <Fact>
    Public Sub FindsHorizontalAndVerticalEdges()
        StartMIL()
        Dim f As String = Path.Combine(Work, "edge.bmp"), score As Single
        Dim img As Byte(,) = Canvas(50)
        Fill(img, 0, 200, 640, 280, 200)      ' bright from row 200 down
        SaveBmp(f, img)
        gMIL.LoadImage(f)
        ' The step from 50 to 200 starts at row 200, and that row is returned.
        Assert.Equal(200, gMIL.GEdgeDetect2(True, {100, 100, 200, 200}, True, 50, score))
        Assert.InRange(score, 58.0, 59.5)      ' 100 * 150 * 200 / (255 * 200)

        img = Canvas(50)
        Fill(img, 300, 0, 340, 480, 200)      ' bright from column 300 right
        SaveBmp(f, img)
        gMIL.LoadImage(f)
        ' False selects the vertical search; the step that starts at column 300 is returned.
        Assert.Equal(300, gMIL.GEdgeDetect2(False, {250, 50, 100, 300}, True, 50, score))
    End Sub

    <Fact>
    Public Sub RoiRulesAndMinScore()
        StartMIL()
        Dim img As MIL_ID = MIL.M_NULL
        Dim r As ROI = NewROI(-10, 500, 700, -5)
        ' AllocImg clamps and orders the ROI in place: X -10 goes to 0, Y2 -5 to 0, Y 500 to 479
        ' and X2 700 to 639, giving (0, 0)-(639, 479).
        gMIL.AllocImg(img, r)
        Assert.Equal({0, 0, 639, 479}, {r.X, r.Y, r.X2, r.Y2})
        Assert.NotEqual(MIL.M_NULL, img)
        ' X = 700 and X2 = 800 both clamp to 639 and end up as the full width.
        r = NewROI(700, 10, 800, 20)
        gMIL.AllocImg(img, r)
        Assert.Equal({0, 10, 639, 20}, {r.X, r.Y, r.X2, r.Y2})

        ' An analysis routine clamps CurROI in place.
        gMIL.VideoLicenses = clsmyMIL.LicenseEnum.IMAGE_ANALYSIS
        Dim f As String = Path.Combine(Work, "line.bmp"), x, y As Double
        SaveBmp(f, LineImage())
        gMIL.LoadImage(f)
        ' The ROI reaches past both sides of the image, and only x should change.
        gMIL.CurROI = NewROI(-20, 150, 900, 349)
        Assert.True(gMIL.GlobalFindBlobLine(10, x, y))
        Assert.Equal({0, 150, 639, 349}, {gMIL.CurROI.X, gMIL.CurROI.Y, gMIL.CurROI.X2, gMIL.CurROI.Y2})

        Dim c As New ROI
        c.CopyFrom(NewROI(30, 40, 10, 20))
        ' CopyFrom puts the corners in order, so (30, 40)-(10, 20) becomes (10, 20)-(30, 40).
        Assert.Equal({10, 20, 30, 40}, {c.X, c.Y, c.X2, c.Y2})
        Dim s As ROI = NewROI(5, 7, 13, -3).Scale(0.5, 0.5)
        ' Halves are rounded to even: 2.5 gives 2, 3.5 gives 4, 6.5 gives 6 and -1.5 gives -2.
        Assert.Equal({2, 4, 6, -2}, {s.X, s.Y, s.X2, s.Y2})
        Dim q As ROI = NewROI(13, 4, 7, -3)
        q.Round()
        ' Each value is taken down to a multiple of 4: 13 gives 12, 7 gives 4 and -3 gives -4.
        Assert.Equal({12, 4, 4, -4}, {q.X, q.Y, q.X2, q.Y2})

        ' The asserts expect 0 for an empty array, the smaller value 80.2, and 200 when both
        ' values exceed 200.
        Assert.Equal(0.0, FindMinScore(New Double() {}))
        Assert.Equal(80.2, FindMinScore(New Double() {95.5, 80.2}))
        Assert.Equal(200.0, FindMinScore(New Double() {250, 300}))
    End Sub
End Class

' Turns a lens: each move rewrites the camera frame, sharpest at position 7.
Public Class TestLens
    ''' <summary>
    ''' Every position passed to moveaxis is recorded in call order.
    ''' </summary>
    Public ReadOnly Moves As New List(Of Integer)
    Public FrameFile As String
    Public Sub moveaxis(ByVal pos As Integer)
        Moves.Add(pos)
        ' Contrast is 100 at position 7 and drops 12 per step: positions 0 and 14 give 16, and
        ' from 16 steps away it is clamped at 0.
        Dim contrast As Integer = Math.Max(0, 100 - 12 * Math.Abs(pos - 7))
        Dim img As Byte(,) = Canvas(128)
        For y As Integer = 0 To 479 Step 8
            ' Alternate 8-row bands start at x 0 or 8 with a 16-pixel step, making a checkerboard.
            ' The squares are 128 + contrast \ 2: 178 at position 7 and 136 at position 0, on a
            ' background of 128.
            For x As Integer = If((y \ 8) Mod 2 = 0, 0, 8) To 639 Step 16
                Fill(img, x, y, 8, 8, CByte(128 + contrast \ 2))
            Next
        Next
        ' Each move overwrites the same frame file, so the next grab sees the new sharpness.
        SaveBmp(FrameFile, img)
    End Sub
End Class

Public Class MILGrabTests
    Implements IDisposable

    Private ReadOnly Cam As String = NewDir()

    Public Sub New()
        ' The tests rely on grabs reading channel n's frame from chN.bmp in this folder.
        Environment.SetEnvironmentVariable("MIL_CAMERA_DIR", Cam)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The lens set by FindFocusPicksTheSharpestPosition is cleared from the global so it does
        ' not reach the next test.
        ptrTester = Nothing
        If gMIL IsNot Nothing Then gMIL.Dispose()
        DeleteDir(Cam)
    End Sub

    <Fact>
    Public Sub GrabAndChannelSwitchingWithTheirEvents()
        ' Channel 0 is 50 on the left half and 200 on the right; channel 2 is 250 on the left
        ' quarter and 20 elsewhere.
        Dim ch0 As Byte(,) = Canvas(200), ch2 As Byte(,) = Canvas(20)
        Fill(ch0, 0, 0, 320, 480, 50)          ' dark left half
        Fill(ch2, 0, 0, 160, 480, 250)         ' bright left quarter
        SaveBmp(Path.Combine(Cam, "ch0.bmp"), ch0)
        SaveBmp(Path.Combine(Cam, "ch2.bmp"), ch2)
        StartMIL()
        Dim changes As New List(Of String), notices As New List(Of String)
        ' Each MilChanged event is logged as "channel,grabbing", so the asserts can check the
        ' latest state.
        AddHandler gMIL.MilChanged, Sub(c, g) changes.Add(c & "," & g)
        AddHandler gMIL.ImgProcResult, Sub(t) notices.Add(t)
        Dim f As String = Path.Combine(Cam, "shot.bmp")

        gMIL.Grab(True)
        Assert.True(gMIL.Grabbing)
        Assert.Equal("0,True", changes.Last())
        gMIL.SaveImage(f)
        ' The live buffer shows channel 0: 50 at x 10 and 200 at x 630.
        Assert.Equal(50, GreyAt(f, 10, 10))
        Assert.Equal(200, GreyAt(f, 630, 10))

        ' Channel 1 has no camera: the notice, and grabbing cannot restart.
        gMIL.VideoChannel = 1
        Assert.Equal(1S, gMIL.VideoChannel)
        Assert.Contains("No camera on channel Align!", notices)
        Assert.False(gMIL.Grabbing)
        Assert.Equal("1,False", changes.Last())

        ' Channel 2 mirrored in X: the bright quarter comes out on the right.
        notices.Clear()
        ' The mirror flag is set in settings before the switch, so channel 2 is opened with it on.
        gVSettings.VChanSettings(2).MirrorX = True
        gMIL.VideoChannel = 2
        Assert.Empty(notices)
        Assert.Equal("2,False", changes.Last())
        ' The still buffer gets the mirrored frame, so the bright x 0..159 moves to 480..639: x 10
        ' reads 20 and x 630 reads 250.
        gMIL.Snap()
        gMIL.SaveImage(f, gMIL.ImgBufStill)
        Assert.Equal(20, GreyAt(f, 10, 10))
        Assert.Equal(250, GreyAt(f, 630, 10))
        ' Grabbing can start again once the channel has a camera.
        gMIL.Grab(True)
        Assert.Equal("2,True", changes.Last())
    End Sub

    <Fact>
    Public Sub FindFocusPicksTheSharpestPosition()
        ' The lens writes channel 0's frame; the first move creates the file before StartMIL.
        Dim lens As New TestLens With {.FrameFile = Path.Combine(Cam, "ch0.bmp")}
        lens.moveaxis(0)
        StartMIL()
        ' A callback captured by an earlier test's client would take the lens moves; without one,
        ' the hook moves the in-process tester (ptrTester).
        GetType(clsmyMIL).Assembly.GetType("VDM10NET.modMain").GetField("lastCallback", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        Assert.Null(gCallback)
        ptrTester = lens
        lens.Moves.Clear()
        ' Expected: positions 0..14 are stepped through, then the lens returns to the sharpest, 7,
        ' and 7.0 ends up in SavedPMScore.
        Assert.Equal(7, gMIL.FindFocus(14))
        Assert.Equal(Enumerable.Range(0, 15).Concat({7}).ToArray(), lens.Moves.ToArray())
        Assert.Equal(7.0, SavedPMScore)
    End Sub
End Class
