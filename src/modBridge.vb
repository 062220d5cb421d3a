' Builds frozen WPF drawings of a bridge layout line: a plan view plotting global X against Y, and
' an elevation view plotting station against global Z. Both functions transform each layout point
' through its coordinate system, find the extents and scale the coordinates. Each then draws one
' open polyline through all points, plus a circle at each point flagged for that view. The private
' matrix helpers work on 1-based arrays and leave index 0 unused.
Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.Windows.Media
Imports CSIMDIForm.SAP2000Form

Module modBridge

#Region " Image Generation "

    Public Function GetLayoutLineHorizontalImage(ByVal layout As S_BridgeLayout, _
                                                 ByVal imgWidth As Double, _
                                                 ByVal imgHeight As Double, _
                                                 Optional ByRef HighlightSegment As Boolean = False, _
                                                 Optional ByRef StartStation As Double = 0.0, _
                                                 Optional ByRef EndStation As Double = 0.0 _
                                                 ) As DrawingImage

        Dim pGeom As New PathGeometry()
        Dim pgCol As New PathFigureCollection()
        Dim pFig As New PathFigure()
        Dim gDrawing As New GeometryDrawing()
        Dim gpGroup As New GeometryGroup()
        Dim layoutPointsGL() As S_BridgeLayoutPoint
        Dim ptsBox(,) As Double
        Dim ptsGlobal(,) As Double
        Dim matrix(,) As Double
        Dim XminGlobal, Xmax As Double
        Dim YminGlobal, Ymax As Double
        Dim width, depth As Double
        Dim scaleX, scaleY, scale As Double

        Dim ptsProjectedCenterX, ptsProjectedCenterY As Double
        Dim circleRadius As Double = 1.0

        ' An empty layout yields Nothing instead of an image; each ReDim upper bound equals the
        ' highest 1-based index used, so row and column 0 stay unused.
        If layout.NumberBridgeLayoutPoints = 0 Then
            Return Nothing
        Else
            ReDim layoutPointsGL(layout.NumberBridgeLayoutPoints)
            ReDim ptsBox(3, 1)
            ReDim ptsGlobal(3, 1)
            ReDim matrix(3, 3)
        End If

        'Compute the local (global) location of points
        MatTrans(matrix, SAPData.CoordSystem(layout.csys).T, 3, 3)
        ' Each point's offset from the coordinate system's Ux, Uy and UZ is multiplied by the
        ' transpose of that system's T matrix, built just above, and the result overwrites x, y
        ' and z in layoutPointsGL.
        For k As Integer = 1 To layout.NumberBridgeLayoutPoints
            With layout.BridgeLayoutPoint(k)

                'Save off the point info
                layoutPointsGL(k) = .Clone()

                'Compute the points Global location
                ptsBox(1, 1) = .x - SAPData.CoordSystem(layout.csys).Ux
                ptsBox(2, 1) = .y - SAPData.CoordSystem(layout.csys).Uy
                ptsBox(3, 1) = .z - SAPData.CoordSystem(layout.csys).UZ

                ' Multiplies the 3x3 matrix by the 3x1 offset column into ptsGlobal, which is
                ' reused for every point.
                MatMul(matrix, ptsBox, ptsGlobal, 3, 1, 3)

                'Save off the points values
                layoutPointsGL(k).x = ptsGlobal(1, 1)
                layoutPointsGL(k).y = ptsGlobal(2, 1)
                layoutPointsGL(k).z = ptsGlobal(3, 1)
            End With
        Next

        'Compute the min coordinates in global
        Xmax = -1.0E+30#
        ' The first point scanned replaces each sentinel.
        Ymax = -1.0E+30#
        XminGlobal = 1.0E+30#
        YminGlobal = 1.0E+30#

        'Compute the min and max coordinates in global
        For k As Integer = 1 To layout.NumberBridgeLayoutPoints
            With layoutPointsGL(k)
                ' The extents use only x and y, so z plays no part in the plan-view scale.
                If .x > Xmax Then Xmax = .x
                If .y > Ymax Then Ymax = .y
                If .x < XminGlobal Then XminGlobal = .x
                If .y < YminGlobal Then YminGlobal = .y
            End With
        Next

        'Compute the spans in global
        width = Xmax - XminGlobal
        depth = Ymax - YminGlobal

        ' A zero width is replaced by 1 so scaleX stays non-zero, and a zero depth sets scaleY to
        ' 1 directly, as for a layout running along global X only.
        If width = 0 Then width = 1
        If width = -2 * 10 ^ 30.0# Then width = 1
        If depth = 0 Then
            scaleY = 1
        Else
            scaleY = depth / imgHeight
        End If

        scaleX = width / imgWidth

        'Select the most restrictive scale
        scale = Math.Min(scaleY, scaleX)
        ' Worked example: a width of 200 on a 100 wide image gives scaleX 2, and a depth of 50 on
        ' a 100 high image gives scaleY 0.5, so scale is 0.5 and a point at x 40, y 10 is drawn at
        ' (20, -5); y is negated because the WPF y axis grows downward.
        pFig.StartPoint = New Windows.Point(layoutPointsGL(1).x * scale, -layoutPointsGL(1).y * scale)
        For k As Integer = 1 To layout.NumberBridgeLayoutPoints

            ' The plan view circles points whose ShowThisPoint is 1 or 3; the radius of 10 and the
            ' pen width of 3 below are multiplied by scale, like the coordinates.
            If (layoutPointsGL(k).ShowThisPoint = 1 Or layoutPointsGL(k).ShowThisPoint = 3) Then

                ptsProjectedCenterX = layoutPointsGL(k).x * scale
                ptsProjectedCenterY = -layoutPointsGL(k).y * scale
                gpGroup.Children.Add(New EllipseGeometry(New Point(ptsProjectedCenterX, ptsProjectedCenterY), circleRadius * 10.0 * scale, circleRadius * 10.0 * scale))

            End If

            ' The first point is already the figure's start point, so segments begin at the
            ' second.
            If k > 1 Then
                ptsProjectedCenterX = layoutPointsGL(k).x * scale
                ptsProjectedCenterY = -layoutPointsGL(k).y * scale
                pFig.Segments.Add(New LineSegment(New Point(ptsProjectedCenterX, ptsProjectedCenterY), True))
            End If

        Next


        ' The path is open and unfilled, so the brush fills only the circles, while the pen
        ' strokes both the line and the circles.
        pFig.IsClosed = False
        pFig.IsFilled = False
        pgCol.Add(pFig)
        pGeom.Figures = pgCol
        gpGroup.Children.Add(pGeom)
        gDrawing.Geometry = gpGroup
        gDrawing.Brush = New LinearGradientBrush(Colors.LightBlue, Colors.LightSteelBlue, 45)
        gDrawing.Pen = New Pen(Brushes.Black, 3 * scale)

        'create drawing
        Dim i As New DrawingImage(gDrawing)
        ' Freezing makes the image read-only, so it can be shared across threads and needs no
        ' change tracking.
        i.Freeze()
        Return i
    End Function

    Public Function GetLayoutLineVerticalImage(ByVal layout As S_BridgeLayout, _
                                                ByVal imgWidth As Double, _
                                                ByVal imgHeight As Double, _
                                                Optional ByRef HighlightSegment As Boolean = False, _
                                                Optional ByRef StartStation As Double = 0.0, _
                                                Optional ByRef EndStation As Double = 0.0 _
                                                ) As DrawingImage

        Dim pGeom As New PathGeometry()
        Dim pgCol As New PathFigureCollection()
        Dim pFig As New PathFigure()
        Dim gDrawing As New GeometryDrawing()
        Dim gpGroup As New GeometryGroup()
        Dim layoutPointsGL() As S_BridgeLayoutPoint
        Dim ptsBox(,) As Double
        Dim ptsGlobal(,) As Double
        Dim matrix(,) As Double
        Dim XminGlobal, Xmax As Double
        Dim YminGlobal, Ymax As Double
        Dim width, depth As Double
        Dim scaleX, scaleY, scale As Double

        Dim ptsProjectedCenterX, ptsProjectedCenterY As Double
        Dim circleRadius As Double = 1.0

        If layout.NumberBridgeLayoutPoints = 0 Then
            Return Nothing
        Else
            ReDim layoutPointsGL(layout.NumberBridgeLayoutPoints)
            ReDim ptsBox(3, 1)
            ReDim ptsGlobal(3, 1)
            ReDim matrix(3, 3)
        End If

        'Compute the local (global) location of points
        MatTrans(matrix, SAPData.CoordSystem(layout.csys).T, 3, 3)
        For k As Integer = 1 To layout.NumberBridgeLayoutPoints
            With layout.BridgeLayoutPoint(k)

                'Save off the point info
                layoutPointsGL(k) = .Clone()

                'Compute the points Global location
                ptsBox(1, 1) = .x - SAPData.CoordSystem(layout.csys).Ux
                ptsBox(2, 1) = .y - SAPData.CoordSystem(layout.csys).Uy
                ptsBox(3, 1) = .z - SAPData.CoordSystem(layout.csys).UZ

                MatMul(matrix, ptsBox, ptsGlobal, 3, 1, 3)

                'Save off the points values
                layoutPointsGL(k).x = ptsGlobal(1, 1)
                layoutPointsGL(k).y = ptsGlobal(2, 1)
                layoutPointsGL(k).z = ptsGlobal(3, 1)
            End With
        Next

        'Compute the min coordinates in global
        Xmax = layoutPointsGL(layout.NumberBridgeLayoutPoints).station
        Ymax = -1.0E+30#
        XminGlobal = layoutPointsGL(1).station
        YminGlobal = 1.0E+30#

        'Compute the min and max coordinates in global
        For k As Integer = 1 To layout.NumberBridgeLayoutPoints
            With layoutPointsGL(k)
                If .z > Ymax Then Ymax = .z
                If .z < YminGlobal Then YminGlobal = .z
            End With
        Next

        'Compute the spans in global
        width = Xmax - XminGlobal
        depth = Ymax - YminGlobal

        ' Same fallbacks as the plan view: a constant station gives width 1, and a constant
        ' elevation gives scaleY 1.
        If width = 0 Then width = 1
        If width = -2 * 10 ^ 30.0# Then width = 1
        If depth = 0 Then
            scaleY = 1
        Else
            scaleY = depth / imgHeight
        End If

        scaleX = width / imgWidth

        'Select the most restrictive scale
        scale = Math.Min(scaleY, scaleX)
        ' Example: stations 0 to 1000 on a 500 wide image give scaleX 2, and elevations 10 to 30
        ' on a 100 high image give scaleY 0.2, so a scale of 0.2 places a point at station 500, z
        ' 20 at (100, -4).
        pFig.StartPoint = New Windows.Point(layoutPointsGL(1).station * scale, -layoutPointsGL(1).z * scale)
        For k As Integer = 1 To layout.NumberBridgeLayoutPoints

            ' The elevation view circles points whose ShowThisPoint is 2 or 3.
            If (layoutPointsGL(k).ShowThisPoint = 2 OrElse layoutPointsGL(k).ShowThisPoint = 3) Then

                ptsProjectedCenterX = layoutPointsGL(k).station * scale
                ptsProjectedCenterY = -layoutPointsGL(k).z * scale
                gpGroup.Children.Add(New EllipseGeometry(New Point(ptsProjectedCenterX, ptsProjectedCenterY), circleRadius * 10.0 * scale, circleRadius * 10.0 * scale))

            End If

            If k > 1 Then
                ptsProjectedCenterX = layoutPointsGL(k).station * scale
                ptsProjectedCenterY = -layoutPointsGL(k).z * scale
                pFig.Segments.Add(New LineSegment(New Point(ptsProjectedCenterX, ptsProjectedCenterY), True))
            End If

        Next


        pFig.IsClosed = False
        pFig.IsFilled = False
        pgCol.Add(pFig)
        pGeom.Figures = pgCol
        gpGroup.Children.Add(pGeom)
        gDrawing.Geometry = gpGroup
        gDrawing.Brush = New LinearGradientBrush(Colors.LightBlue, Colors.LightSteelBlue, 45)
        gDrawing.Pen = New Pen(Brushes.Black, 3 * scale)

        'create drawing
        Dim i As New DrawingImage(gDrawing)
        i.Freeze()
        Return i
    End Function

#End Region

#Region " Matrix Operations "

    ''' <summary>
    ''' Sets A(i, j) to B(j, i) for i from 1 to rows and j from 1 to columns, so B must reach index
    ''' columns in its first dimension and rows in its second; index 0 is ignored.
    ''' </summary>
    Private Sub MatTrans(ByRef A(,) As Double, ByRef B(,) As Double, ByRef rows As Integer, ByRef columns As Integer)
        For i As Integer = 1 To rows
            For j As Integer = 1 To columns
                A(i, j) = B(j, i)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Computes C = A times B with 1-based indices, where A is rows by n and B is n by columns;
    ''' each element of C is overwritten, so C need not be cleared first.
    ''' </summary>
    Private Sub MatMul(ByRef A(,) As Double, ByRef B(,) As Double, ByRef C(,) As Double, ByRef rows As Integer, ByRef columns As Integer, ByRef n As Integer)
        Dim sum As Double
        For i As Integer = 1 To rows
            For j As Integer = 1 To columns
                sum = 0
                For k As Integer = 1 To n
                    sum += A(i, k) * B(k, j)
                Next
                C(i, j) = sum
            Next
        Next
    End Sub

#End Region

End Module
