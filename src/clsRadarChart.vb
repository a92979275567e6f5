''' <summary>
''' Draws a radar chart of percentage values into a PictureBox. The constructor loads eight
''' thumbnail images in normal and large sizes. WriteChart replaces the canvas bitmap, places a
''' thumbnail outside each vertex, and draws Grid nested polygons with spokes to the centre. It then
''' draws the data polygon with a small circle at each point. _GetX and _GetY spread the vertices
''' evenly around a circle, starting at the top and going clockwise on screen.
''' </summary>
Public Class clsRadarChart
    Protected _Canvas As PictureBox

    Public LineColor As Color = Color.FromArgb(255, 102, 0)
    Public GridColor As Color = Color.FromArgb(170, 170, 170)
    Public BackgroundColor As Color = Color.White
    Public Grid As Integer = 5
    Public Radius As Integer = 64
    Public ThumbnailSpan As Integer = 0
    Public IsLargeThumbnail As Boolean = False
    Protected _PointRadius As Integer = 2

    Protected _ThumbnailImageList As Image()
    Protected _ThumbnailLargeImageList As Image()

    Public Sub New(ByVal canvas As PictureBox)

        _Canvas = canvas

        ' Index ii holds image number ii + 1; values beyond the eighth get no thumbnail.
        ReDim _ThumbnailImageList(0 To 7)
        ReDim _ThumbnailLargeImageList(0 To 7)
        For ii As Integer = 0 To _ThumbnailImageList.Length - 1
            _ThumbnailImageList(ii) = clsCommon.GetImageFromFile(String.Format("img_standard{0}.png", ii + 1))
            _ThumbnailLargeImageList(ii) = clsCommon.GetImageFromFile(String.Format("img_standard{0}_large.png", ii + 1))
        Next

    End Sub

    ''' <summary>
    ''' チャートへ描画する
    ''' </summary>
    ''' <param name="rateList">描画するデータ</param>
    Public Sub WriteChart(ByVal rateList As Integer())

        ' The old bitmap is disposed before it is replaced; on the first call Image is Nothing and
        ' ?. skips the call.
        _Canvas.Image?.Dispose()
        _Canvas.Image = New Bitmap(_Canvas.Width, _Canvas.Height)

        Dim g As Graphics = Graphics.FromImage(_Canvas.Image)

        '描画モード変更（AntiAlias:滑らかに描画する）
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        g.Clear(BackgroundColor)

        Dim defaultFont As Font = Control.DefaultFont
        Dim brush As Brush = Brushes.Black

        'ペン
        Dim gridPen As New Pen(GridColor, 1)
        Dim linePen As New Pen(LineColor, 2)
        Dim pointPen As New Pen(LineColor, 2)

        ' Centre of the canvas; the Double quotient is rounded when assigned to Integer.
        Dim cw As Integer = _Canvas.Width / 2
        Dim ch As Integer = _Canvas.Height / 2

        ' An empty rateList runs none of the loops, which leaves only the cleared background.
        Dim size As Integer = rateList.Length

        Dim thumbnailImageList As Image()
        If IsLargeThumbnail Then
            thumbnailImageList = _ThumbnailLargeImageList

        Else
            thumbnailImageList = _ThumbnailImageList

        End If

        ' Thumbnails sit on a larger circle: with Radius 64, ThumbnailSpan 0 and a first image 40
        ' pixels wide, 64 + 0 + 32 = 96. The first image's width sets the ring for every
        ' thumbnail.
        Dim thumbnailRadius As Integer = Radius + ThumbnailSpan + CInt(thumbnailImageList(0).Width * 0.8)

        '座標to画像
        For ii As Integer = 0 To size - 1

            Dim x As Double = _GetX(thumbnailRadius, ii, size)
            Dim y As Double = _GetY(thumbnailRadius, ii, size)

            If thumbnailImageList.Length > ii Then
                ' Subtracting half the image size from the vertex centres each thumbnail on it.
                g.DrawImage(thumbnailImageList(ii), CInt(Math.Ceiling(cw + x - thumbnailImageList(ii).Width / 2)), CInt(Math.Ceiling(ch + y - thumbnailImageList(ii).Height / 2)), thumbnailImageList(ii).Width, thumbnailImageList(ii).Height)
            End If
        Next

        For ii As Integer = 0 To size - 1

            Dim x1 As Double = _GetX(Radius, ii, size)
            Dim y1 As Double = _GetY(Radius, ii, size)
            Dim x2 As Double = _GetX(Radius, (ii + 1), size)
            Dim y2 As Double = _GetY(Radius, (ii + 1), size)

            ' With Grid 5, rings are drawn at 20 %, 40 %, 60 %, 80 % and 100 % of Radius.
            For jj As Integer = 1 To Grid
                g.DrawLine(gridPen, New Point(cw + x1 * jj / Grid, ch + y1 * jj / Grid), New Point(cw + x2 * jj / Grid, ch + y2 * jj / Grid))
            Next jj
            g.DrawLine(gridPen, New Point(cw + x1, ch + y1), New Point(cw + x2, ch + y2))
            g.DrawLine(gridPen, New Point(cw + x1, ch + y1), New Point(cw, ch))
        Next

        '座標to座標
        For ii As Integer = 0 To size - 1

            Dim x1 As Double = _GetX(Radius, ii, size)
            Dim y1 As Double = _GetY(Radius, ii, size)
            Dim x2 As Double = _GetX(Radius, (ii + 1), size)
            Dim y2 As Double = _GetY(Radius, (ii + 1), size)

            ' A rate of 100 reaches the outer ring and 50 reaches halfway. Mod wraps the last
            ' vertex to the first so the polygon closes, and _GetX and _GetY at index size give
            ' the same point as index 0.
            Dim r1 As Double = rateList(ii) / 100.0
            Dim r2 As Double = rateList((ii + 1) Mod size) / 100.0

            g.DrawLine(linePen, New Point(cw + r1 * x1, ch + r1 * y1), New Point(cw + r2 * x2, ch + r2 * y2))

            ' Circle of radius _PointRadius centred on the data point.
            g.DrawEllipse(pointPen, CInt(cw + r1 * x1 - _PointRadius), CInt(ch + r1 * y1 - _PointRadius), _PointRadius * 2, _PointRadius * 2)
        Next

        gridPen.Dispose()
        linePen.Dispose()
        pointPen.Dispose()
        g.Dispose()
    End Sub

    ''' <summary>
    ''' X座標の取得
    ''' </summary>
    ''' <param name="radiusLength">半径</param>
    ''' <param name="index">回転インデックス</param>
    ''' <param name="quantity">頂点の数</param>
    ''' <returns>X座標</returns>
    Private Shared Function _GetX(ByVal radiusLength As Double, ByVal index As Integer, ByVal quantity As Integer) As Double
        ' The −π/2 offset puts index 0 at the top: with 4 vertices, index 0 is (0, −r) and index 1
        ' is (r, 0) to its right, because screen y grows downward.
        Return radiusLength * Math.Cos(2 * Math.PI * index / quantity - Math.PI / 2)
    End Function

    ''' <summary>
    ''' Y座標の取得
    ''' </summary>
    ''' <param name="radiusLength">半径</param>
    ''' <param name="index">回転インデックス</param>
    ''' <param name="quantity">頂点の数</param>
    ''' <returns>Y座標</returns>
    Private Shared Function _GetY(radiusLength As Double, index As Integer, quantity As Integer) As Double
        Return radiusLength * Math.Sin(2 * Math.PI * index / quantity - Math.PI / 2)
    End Function
End Class
