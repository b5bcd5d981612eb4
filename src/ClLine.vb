#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

''' <summary>
''' A 2D line in one of two forms. A vertical line keeps its x position in y, with m and b zero, and
''' is marked vertical. Any other line is y = m*x + b, with y left zero.
''' </summary>
Public Class ClLine

#Region "member variables"

    Private y As Double = 0
    Private m As Double = 0
    Private b As Double = 0
    Private vertical As Boolean = False

#End Region

#Region "constructors"

    ' Constructors
    Public Sub New()

    End Sub
    Public Sub New(ByVal y As Double, ByVal m As Double, ByVal b As Double)
        Me.y = y
        Me.m = m
        Me.b = b
    End Sub
    ''' <summary>
    ''' Coincident points leave all three fields zero. Example: (0,2) and (4,6) give m = 4/4 = 1 and
    ''' b = 6 - 1*4 = 2.
    ''' </summary>
    Public Sub New(ByVal p1 As ClGearPoint, ByVal p2 As ClGearPoint)
        If p1.distance(p2) <> 0 Then
            ' Equal x coordinates mean a vertical line, so its x position goes into y and nothing
            ' is divided by zero.
            If (p2.xCoord - p1.xCoord) = 0 Then
                y = p1.xCoord
                vertical = True
            Else
                Dim x1 As Double = p1.xCoord
                Dim y1 As Double = p1.yCoord
                Dim x2 As Double = p2.xCoord
                Dim y2 As Double = p2.yCoord
                m = (y2 - y1) / (x2 - x1)
                b = y2 - (m * x2)
            End If
        End If
    End Sub

#End Region

#Region "public methods properties"

    ' Properties
    Public Property yVal() As Double
        Get
            Return y
        End Get
        Set(ByVal value As Double)
            y = value
        End Set
    End Property
    Public Property mVal() As Double
        Get
            Return m
        End Get
        Set(ByVal value As Double)
            m = value
        End Set
    End Property
    Public Property bVal() As Double
        Get
            Return b
        End Get
        Set(ByVal value As Double)
            b = value
        End Set
    End Property

    ' Methods
    Public Function intersection(ByVal line As ClLine) As ClGearPoint
        ' Two vertical lines, or two other lines with equal m, including identical lines, count as
        ' parallel and return Nothing.
        If Not parallelTo(line) Then
            Dim xSchnitt, ySchnitt As Double
            ' wenn beide linien parallel zur x achse oder y achse sind 
            If (parallelToX() Or parallelToY()) And (line.parallelToX() Or line.parallelToY()) Then
                ' Here one line is horizontal and the other vertical. x comes from the vertical
                ' line's y and y from the horizontal line's b.
                If parallelToX() Then
                    xSchnitt = line.yVal
                    ySchnitt = b
                Else
                    xSchnitt = y
                    ySchnitt = line.bVal
                End If
                ' wenn eine gerade parallel zur x achse ist 
            ElseIf parallelToX() Or line.parallelToX() Then
                ' The other line is neither horizontal nor vertical here, so its slope is nonzero.
                ' Solving b = other m * x + other b gives x.
                If parallelToX() Then
                    ySchnitt = b
                    xSchnitt = (ySchnitt - line.bVal()) / line.mVal
                Else
                    ySchnitt = line.bVal
                    xSchnitt = (ySchnitt - b) / m
                End If
                ' wenn eine gerade parallel zur y achse ist 
            ElseIf parallelToY() Or line.parallelToY() Then
                ' Example: vertical x = 3 (y = 3) against y = x + 2 gives the point (3, 5).
                If parallelToY() Then
                    xSchnitt = y
                    ySchnitt = xSchnitt * line.mVal + line.bVal
                Else
                    xSchnitt = line.yVal
                    ySchnitt = xSchnitt * m + b
                End If
            Else
                ' Setting m1*x + b1 = m2*x + b2 gives x = -(b1 - b2)/(m1 - m2). Example: y = 2x +
                ' 1 and y = -x + 4 give x = 3/3 = 1, y = 3.
                Dim m12 As Double = m - line.mVal
                Dim b12 As Double = b - line.bVal
                xSchnitt = b12 * (-1) / m12
                ySchnitt = xSchnitt * m + b
            End If
            Return New ClGearPoint(xSchnitt, ySchnitt)
        Else
            Return Nothing
        End If
    End Function
    Public Function equalTo(ByVal line As ClLine) As Boolean
        Dim bool As Boolean = False
        If line.yVal = Me.y And line.mVal = Me.m And line.bVal = Me.b And line.parallelToY() = parallelToY() Then bool = True
        Return bool
    End Function
    Public Function parallelTo(ByVal line As ClLine) As Boolean
        Dim bool As Boolean = False
        If line.parallelToY() = parallelToY() And (parallelToY() Or line.mVal = Me.m) Then bool = True
        Return bool
    End Function
    ''' <summary>
    ''' True for a horizontal line y = b.
    ''' </summary>
    Public Function parallelToX() As Boolean
        Dim bool As Boolean = False
        If Not parallelToY() And m = 0 Then bool = True
        Return bool
    End Function
    ''' <summary>
    ''' True for a vertical line: one marked so, or one with its x position in y.
    ''' </summary>
    Public Function parallelToY() As Boolean
        Dim bool As Boolean = False
        If vertical Or y <> 0 Then bool = True
        Return bool
    End Function

#End Region

End Class
