' Holds a rectangle as two corners; CopyFrom normalizes them, Scale returns a resized copy, Round
' snaps to a grid, and P1/P2 return corners as Points.
Imports Matrox.MatroxImagingLibrary
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Imaging

Public Class ROI
    Public Property X As Integer = 0
    Public Property Y As Integer = 0
    Public Property X2 As Integer = 0
    Public Property Y2 As Integer = 0
    Public Sub CopyFrom(ByVal r As ROI)
        ' Sorts each axis so X<=X2 and Y<=Y2, whichever corner r lists first.
        X = Math.Min(r.X, r.X2)
        X2 = Math.Max(r.X, r.X2)
        Y = Math.Min(r.Y, r.Y2)
        Y2 = Math.Max(r.Y, r.Y2)
    End Sub
    Public Function Scale(ByVal XZoom As Single, ByVal YZoom As Single) As ROI
        Dim d = New ROI
        ' CInt rounds halves to even (2.5 becomes 2), and the corners are not reordered.
        d.X = CInt(X * XZoom)
        d.Y = CInt(Y * YZoom)
        d.X2 = CInt(X2 * XZoom)
        d.Y2 = CInt(Y2 * YZoom)
        Return d
    End Function
    Public Sub Round(Optional ByVal nplaces As Int16 = 2)
        ' Clears the low nplaces bits, so with 2 the value 13 becomes 12 and -5 becomes -8.
        X = X >> nplaces << nplaces
        X2 = X2 >> nplaces << nplaces
        Y = Y >> nplaces << nplaces
        Y2 = Y2 >> nplaces << nplaces
    End Sub
    Public ReadOnly Property P1 As Point
        Get
            Return New Point(X, Y)
        End Get
    End Property
    Public ReadOnly Property P2 As Point
        Get
            Return New Point(X2, Y2)
        End Get
    End Property
End Class
