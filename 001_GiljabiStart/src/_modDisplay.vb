' Repositions forms with a chosen opacity and reshapes them so their corners are rounded. Each
' shaping routine builds one GraphicsPath from the full form rectangle plus, at each corner, a
' quarter arc and a small triangle. It then turns the path into the form's Region and disposes the
' path. AutoFormShape_Trans uses radii 6, 8, 8 and 10 for the top-left, top-right, bottom-left and
' bottom-right corners, while AutoFormShape uses 6 at every corner. The Region is cut from Width
' and Height as they are at the time of the call, so it has to be applied again after the form is
' resized.
Option Strict Off
Option Explicit On
Module _modDisplay
    
    
    Public Frm_Down_Check As Boolean

    ''' <summary>
    ''' Sets Left, Top and Opacity through late binding, so formName can be any object that exposes
    ''' those members. The default opacity of 1 leaves the window fully opaque. The function never
    ''' assigns its result, so it returns False.
    ''' </summary>
    Public Function g_TransparentWindow(ByVal formName As Object, ByVal x As Integer, ByVal y As Integer, Optional ByVal sgValue As Single = 1) As Boolean

        With formName
                .Left = x
                .Top = y
                .Opacity = sgValue
        End With
    End Function
    Public Sub AutoFormShape_Trans(ByRef frm As Windows.Forms.Form)

        Dim uPath As Drawing2D.GraphicsPath
        uPath = New Drawing2D.GraphicsPath

        Dim 원본 As New Rectangle(0, 0, frm.Width, frm.Height)

        Dim capRC1 As Rectangle
        Dim capRC2 As Rectangle
        Dim capRC3 As Rectangle
        Dim capRC4 As Rectangle
        Dim capPO1() As Point
        Dim capPO2() As Point
        Dim capPO3() As Point
        Dim capPO4() As Point

        Dim radius As Single
        Dim diameter As Single
        Dim fWidth As Single = frm.Width
        Dim fHeight As Single = frm.Height

        'start
        'topleft
        radius = 6
        diameter = radius * 2
        capRC1 = New Rectangle(0, 0, diameter, diameter)
        ReDim capPO1(2)
        capPO1(0) = New Point(0, 0)
        capPO1(1) = New Point(radius, 0)
        capPO1(2) = New Point(0, radius)

        'top right
        radius = 8
        ' The bounding square is twice the radius, e.g. radius 8 gives a 16 by 16 square. diameter is
        ' not reset before the bottom-left corner, so that corner also gets radius 8.
        diameter = radius * 2
        capRC2 = New Rectangle(fWidth - diameter, 0, diameter, diameter)
        ReDim capPO2(2)
        capPO2(0) = New Point(fWidth - radius, 0)
        capPO2(1) = New Point(fWidth, 0)
        capPO2(2) = New Point(fWidth, radius)

        'bottom left
        capRC3 = New Rectangle(0, fHeight - diameter, diameter, diameter)
        ReDim capPO3(2)
        capPO3(0) = New Point(0, fHeight - radius)
        capPO3(1) = New Point(0, fHeight)
        capPO3(2) = New Point(radius, fHeight)

        'bottom right
        radius = 10
        diameter = radius * 2
        ' Bottom-right uses radius 10: the arc box is 20 by 20 at (Width-20, Height-20), and the
        ' arc runs from (Width, Height-10) to (Width-10, Height), matching the triangle's two edge
        ' points.
        capRC4 = New Rectangle(fWidth - diameter, fHeight - diameter, diameter, diameter)
        ReDim capPO4(2)
        capPO4(0) = New Point(fWidth, fHeight - radius)
        capPO4(1) = New Point(fWidth - radius, fHeight)
        capPO4(2) = New Point(fWidth, fHeight)

        '조립and그리기
        uPath.AddRectangle(원본)

        ' The path's default alternate fill mode leaves out any area that is covered an even
        ' number of times. Each corner triangle overlaps the rectangle and so is cut out. The
        ' closed arc segment, lying between the triangle's long side and the curve, is then added
        ' back, so only the sliver outside the curve is removed. In the top-left corner, the
        ' triangle is (0,0),(6,0),(0,6) and the arc runs from (0,6) to (6,0) around the centre
        ' (6,6).
        uPath.AddArc(capRC1, 180, 90)
        uPath.AddPolygon(capPO1)

        uPath.AddArc(capRC2, 0, -90)
        uPath.AddPolygon(capPO2)

        uPath.AddArc(capRC3, 180, -90)
        uPath.AddPolygon(capPO3)

        uPath.AddArc(capRC4, 0, 90)
        uPath.AddPolygon(capPO4)

        frm.Region = New Region(uPath)
        uPath.Dispose()

    End Sub
    Public Sub AutoFormShape(ByRef frm As Windows.Forms.Form)

        Dim uPath As Drawing2D.GraphicsPath
        uPath = New Drawing2D.GraphicsPath

        Dim 원본 As New Rectangle(0, 0, frm.Width, frm.Height)

        Dim capRC1 As Rectangle
        Dim capRC2 As Rectangle
        Dim capRC3 As Rectangle
        Dim capRC4 As Rectangle
        Dim capPO1() As Point
        Dim capPO2() As Point
        Dim capPO3() As Point
        Dim capPO4() As Point

        Dim radius As Single
        Dim diameter As Single
        Dim fWidth As Single = frm.Width
        Dim fHeight As Single = frm.Height

        'start
        'topleft
        radius = 6
        ' The single diameter of 12 is reused for all four corner boxes, and radius stays 6 for
        ' every triangle, so all corners get the same rounding.
        diameter = radius * 2
        capRC1 = New Rectangle(0, 0, diameter, diameter)
        ReDim capPO1(2)
        capPO1(0) = New Point(0, 0)
        capPO1(1) = New Point(radius, 0)
        capPO1(2) = New Point(0, radius)

        'top right
        capRC2 = New Rectangle(fWidth - diameter, 0, diameter, diameter)
        ReDim capPO2(2)
        capPO2(0) = New Point(fWidth - radius, 0)
        capPO2(1) = New Point(fWidth, 0)
        capPO2(2) = New Point(fWidth, radius)

        'bottom left
        capRC3 = New Rectangle(0, fHeight - diameter, diameter, diameter)
        ReDim capPO3(2)
        capPO3(0) = New Point(0, fHeight - radius)
        capPO3(1) = New Point(0, fHeight)
        capPO3(2) = New Point(radius, fHeight)

        'bottom right
        capRC4 = New Rectangle(fWidth - diameter, fHeight - diameter, diameter, diameter)
        ReDim capPO4(2)
        capPO4(0) = New Point(fWidth, fHeight - radius)
        capPO4(1) = New Point(fWidth - radius, fHeight)
        capPO4(2) = New Point(fWidth, fHeight)

        '조립and그리기
        uPath.AddRectangle(원본)

        uPath.AddArc(capRC1, 180, 90)
        uPath.AddPolygon(capPO1)

        uPath.AddArc(capRC2, 0, -90)
        uPath.AddPolygon(capPO2)

        uPath.AddArc(capRC3, 180, -90)
        uPath.AddPolygon(capPO3)

        uPath.AddArc(capRC4, 0, 90)
        uPath.AddPolygon(capPO4)

        frm.Region = New Region(uPath)
        uPath.Dispose()

    End Sub
End Module
