#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

''' <summary>
''' A point of a tooth gap or flank list, in the unit of the data it was read from (mm).
''' </summary>
Public Class Point3D

    Public x As Double
    Public y As Double
    Public z As Double

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub

    ''' <summary>
    ''' Euclidean distance to other.
    ''' </summary>
    Public Function distance(ByVal other As Point3D) As Double
        Return Math.Sqrt((other.x - x) * (other.x - x) + (other.y - y) * (other.y - y) + (other.z - z) * (other.z - z))
    End Function

End Class
