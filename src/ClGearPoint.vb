#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

''' <summary>
''' A point in the plane as ClLine uses it: a Point3D with z = 0, its coordinates named xCoord and
''' yCoord. distance comes from Point3D.
''' </summary>
Public Class ClGearPoint
    Inherits Point3D

    Public Sub New(ByVal x As Double, ByVal y As Double)
        MyBase.New(x, y, 0)
    End Sub

    Public Property xCoord() As Double
        Get
            Return x
        End Get
        Set(ByVal value As Double)
            x = value
        End Set
    End Property

    Public Property yCoord() As Double
        Get
            Return y
        End Get
        Set(ByVal value As Double)
            y = value
        End Set
    End Property

End Class
