' Stand-in for the CAD host's API: the unit-of-measure service (distances in metres and inches).

Namespace Ingr.SP3D.Common.Middle.Services

    Public Class MiddleServiceProvider
        Public Shared ReadOnly Property UOMMgr As New UOMManager
    End Class

    Public Class UOMManager
        Public Function ConvertUnitToUnit(unitType As UnitType, value As Double, fromUnit As UnitName, toUnit As UnitName) As Double
            Return value * Metres(fromUnit) / Metres(toUnit)
        End Function

        ''' <summary>The length of one unit in metres (1 inch = 0.0254 m exactly).</summary>
        Private Shared Function Metres(unit As UnitName) As Double
            Return If(unit = UnitName.DISTANCE_INCH, 0.0254, 1)
        End Function
    End Class

    Public Enum UnitType
        Distance
    End Enum

    Public Enum UnitName
        DISTANCE_INCH
        DISTANCE_METER
    End Enum

End Namespace
