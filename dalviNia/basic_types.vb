''' <summary>
''' Value types with public fields; Empty is the all-zero default.
''' </summary>
Public Structure Point
    Public X As Integer
    Public Y As Integer
    Public Shared ReadOnly Empty As Point
    Public Sub New(xx As Integer, yy As Integer)
        X = xx
        Y = yy
    End Sub
End Structure
Public Structure PointF
    Public X As Single
    Public Y As Single
    Public Shared ReadOnly Empty As PointF
    Public Sub New(xx As Single, yy As Single)
        X = xx
        Y = yy
    End Sub
End Structure
Public Structure Size
    Public Width As Integer
    Public Height As Integer
    Public Shared ReadOnly Empty As Size
    Public Sub New(w As Integer, h As Integer)
        Width = w
        Height = h
    End Sub
    ''' <summary>
    ''' Equal only when both fields match, so (10,20) and (20,10) differ.
    ''' </summary>
    Public Shared Operator =(sz1 As Size, sz2 As Size) As Boolean
        If (sz1.Width <> sz2.Width) OrElse (sz1.Height <> sz2.Height) Then
            Return False
        End If
        Return True
    End Operator
    Public Shared Operator <>(sz1 As Size, sz2 As Size) As Boolean
        ' VB requires = and <> to be declared as a pair; defining <> as the negation of = keeps
        ' the two from disagreeing.
        Return Not sz1 = sz2
    End Operator
End Structure
''' <summary>
''' Right and Bottom are exclusive: X + Width and Y + Height.
''' </summary>
Public Structure Rectangle
    Public X As Integer
    Public Y As Integer
    Public Width As Integer
    Public Height As Integer
    ''' <summary>
    ''' Nothing gives all four fields zero, so a test with = Empty is True only when X, Y, Width and
    ''' Height are all zero; (0,0,0,5) is not Empty.
    ''' </summary>
    Public Shared Empty As Rectangle = Nothing
    Public Sub New(xx As Integer, yy As Integer, ww As Integer, hh As Integer)
        X = xx
        Y = yy
        Width = ww
        Height = hh
    End Sub
    ''' <summary>
    ''' Copies the point's X and Y and the size's Width and Height, so New Rectangle(Point.Empty,
    ''' sz) gives a rectangle at the origin covering sz.
    ''' </summary>
    Public Sub New(p As Point, sz As Size)
        X = p.X
        Y = p.Y
        Width = sz.Width
        Height = sz.Height
    End Sub
    Public ReadOnly Property Location As Point
        Get
            Return New Point(X, Y)
        End Get
    End Property
    Public ReadOnly Property Size As Size
        Get
            Return New Size(Width, Height)
        End Get
    End Property
    ''' <summary>
    ''' Edges count as inside: (0,0,100,100) contains (50,0,50,100).
    ''' </summary>
    Public Function Contains(rect As Rectangle) As Boolean
        ' Any edge of rect outside this rectangle fails the test. (0,0,100,100) does not contain
        ' (60,0,50,10), because 60 + 50 = 110 > 100.
        If (X > rect.X) OrElse (rect.X + rect.Width > X + Width) OrElse (Y > rect.Y) OrElse (rect.Y + rect.Height > Y + Height) Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' A bounding box with no special case for empty input. Union of Empty and (10,10,5,5) gives
    ''' (0,0,15,15), so callers check Empty first.
    ''' </summary>
    Public Shared Function Union(a As Rectangle, b As Rectangle) As Rectangle
        ' Takes the smallest left and top and the largest right and bottom. (10,10,5,5) and
        ' (20,0,10,10) give x0 = 10, x1 = 30, y0 = 0 and y1 = 15, so the result is (10,0,20,15).
        Dim x0 As Integer = Math.Min(a.X, b.X)
        Dim x1 As Integer = Math.Max(a.X + a.Width, b.X + b.Width)
        Dim y0 As Integer = Math.Min(a.Y, b.Y)
        Dim y1 As Integer = Math.Max(a.Y + a.Height, b.Y + b.Height)
        Return New Rectangle(x0, y0, x1 - x0, y1 - y0)
    End Function
    Public ReadOnly Property Top() As Integer
        Get
            Return Y
        End Get
    End Property
    Public ReadOnly Property Left() As Integer
        Get
            Return X
        End Get
    End Property
    Public ReadOnly Property Right() As Integer
        Get
            Return X + Width
        End Get
    End Property
    Public ReadOnly Property Bottom() As Integer
        Get
            Return Y + Height
        End Get
    End Property
    Public Function Contains(pt As Point) As Boolean
        ' Passes the point to the integer overload, so a point on the right or bottom edge counts
        ' as outside, unlike the rectangle overload, where those edges count as inside.
        Return Contains(pt.X, pt.Y)
    End Function
    ''' <summary>
    ''' Right and bottom edges are excluded: (0,0,100,100) contains (99,99) but not (100,0).
    ''' </summary>
    Public Function Contains(x As Integer, y As Integer) As Boolean
        If (Me.X > x) OrElse (x >= Me.X + Width) OrElse (Me.Y > y) OrElse (y >= Me.Y + Height) Then
            Return False
        End If
        Return True
    End Function
    Public Shared Operator =(left As Rectangle, right As Rectangle) As Boolean
        ' Compares field by field and returns False at the first difference. Rectangles of the
        ' same size at different positions are not equal.
        If (left.X <> right.X) OrElse (left.Y <> right.Y) OrElse (left.Width <> right.Width) OrElse (left.Height <> right.Height) Then
            Return False
        End If
        Return True
    End Operator
    Public Shared Operator <>(left As Rectangle, right As Rectangle) As Boolean
        Return Not left = right
    End Operator
    Public Overrides Function ToString() As String
        ' For example, (1,2,3,4) gives "{X=1,Y=2,Width=3,Height=4}".
        Return "{X=" + X.ToString() + ",Y=" + Y.ToString() + ",Width=" + Width.ToString() + ",Height=" + Height.ToString() + "}"
    End Function
End Structure
