Imports System.Collections.ObjectModel

''' <summary>
''' This class supports the symbols defined by Dallatia_Elecsymbol.
''' </summary>
Partial Public Class ENRVDeadEndSingleG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition

    ''' <summary>
    ''' Builds a transformation matrix from a translation and Euler angles (radians).
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Ingr.SP3D.Common.Middle.Vector, ByVal eulerAngles As Ingr.SP3D.Common.Middle.Vector) As Object
        ' The Euler angles are turned into a unit quaternion through half-angles, and then
        ' into a 3x3 rotation. This formula rotates about X first, then Y, then Z, all about
        ' fixed axes.
        Dim sinHalfY As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim cosHalfY As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sinHalfZ As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim cosHalfZ As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sinHalfX As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim cosHalfX As Double = System.Math.Cos(eulerAngles.X / 2)
        Dim cosYcosZ As Double = cosHalfY * cosHalfZ
        Dim sinYsinZ As Double = sinHalfY * sinHalfZ
        Dim qx As Double = sinHalfX * cosYcosZ - cosHalfX * sinYsinZ
        Dim qy As Double = cosHalfX * sinHalfY * cosHalfZ + sinHalfX * cosHalfY * sinHalfZ
        Dim qz As Double = cosHalfX * cosHalfY * sinHalfZ - sinHalfX * sinHalfY * cosHalfZ
        Dim qw As Double = cosHalfX * cosYcosZ + sinHalfX * sinYsinZ
        ' Indices 0-2, 4-6 and 8-10 hold the rotation, and 12-14 hold the translation. Indices
        ' 3, 7, 11 and 15 are set to 0, 0, 0 and 1 so the matrix stays affine. The quaternion
        ' has unit length, so the rotation never scales geometry.
        Dim matrix As New Ingr.SP3D.Common.Middle.Matrix4X4
        ' With Z = 90 degrees, qz = qw = 0.7071 and qx = qy = 0. Indices 0-2 become (0, 1, 0)
        ' and 4-6 become (-1, 0, 0), so local X is turned onto +Y.
        matrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        matrix.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        matrix.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        matrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        matrix.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        matrix.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        matrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        matrix.SetIndexValue(11, 0)
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)
        ' Returned as Object. Callers assign it or CType it back to Matrix4X4.
        Return matrix
    End Function

    ''' <summary>
    ''' Construct the geometry outputs.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        Try
            ' Create lists of outputs.

            Dim symbolGeometryHelper As Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
            Dim geom3d As Ingr.SP3D.Common.Middle.Geometry3d

            Dim placePointBaseColl As Collection(Of Ingr.SP3D.Common.Middle.Position)

            ' Create the new geometry helper to start constructing geometric outputs (Shape namespace).
            ' Subsequently, flanges and bolts can be created by using methods such as CreateFlange and CreateCylinder.
            symbolGeometryHelper = New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper

            'Set the active position and orientation using a transformation matrix.
            Dim symbolxMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4
            ' symbolFinal is set once further down. The Cap, CapCover, Hinge and Support2
            ' outputs all share it.
            Dim symbolFinal As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim symboltempx As Ingr.SP3D.Common.Middle.Vector
            Dim symboltempEuler As Ingr.SP3D.Common.Middle.Vector

            'Encloser Box
            If DimEBBR_A.Value > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(-DimEBBR_A.Value/2, -(DimENR_L.Value/2.5)/2, 0)
    ' With all angles zero the matrix is a pure translation. The offset (-A/2, -L/5, 0) makes
    ' the block span X from -A/2 to A/2 and Y from -L/2.5 to 0. With the defaults that is X
    ' ±0.04445, Y from -0.08128 to 0 and Z ±0.06469. The guard tests only A, while the length
    ' and height come from L and H.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    ' A fresh matrix is handed to the helper for every output, so no setting from an earlier
    ' output carries over. Placement is left to the Transform call that follows.
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    ' Each profile gets its own collection. The first point is repeated last so the line
    ' string closes.
    placePointBaseColl = New Collection(Of Ingr.SP3D.Common.Middle.Position)

    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/2.5)/2, -DimENR_H.Value/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/2.5/2, -DimENR_H.Value/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/2.5/2, DimENR_H.Value/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/2.5)/2, DimENR_H.Value/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/2.5)/2, -DimENR_H.Value/2, False))
    

    ' The rectangle lies in the YZ plane and is swept along +X by A. True caps both ends so
    ' the result is a solid.
    geom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(placePointBaseColl), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimEBBR_A.Value, True)
    geom3d.Transform(symbolxMatrix)

    ' Each output is written only when its guard holds, so the set of names produced depends
    ' on the inputs. This is what the class's VariableOutputs attribute allows for.
    SimplePhysical.Outputs("Body") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

    'Encloser Box
            If DimEBBR_A.Value > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(-DimEBBR_A.Value/2, -(DimENR_L.Value/24)/2-DimENR_L.Value/2.5, 0)
    ' Body2 is a plate L/24 thick that sits flush against Body's -Y face. Y spans from -L/2.5
    ' - L/24 to -L/2.5, which is -0.08975 to -0.08128 with the defaults.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    placePointBaseColl = New Collection(Of Ingr.SP3D.Common.Middle.Position)

    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/24)/2, -DimENR_H.Value/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/24/2, -DimENR_H.Value/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/24/2, DimENR_H.Value/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/24)/2, DimENR_H.Value/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/24)/2, -DimENR_H.Value/2, False))
    

    geom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(placePointBaseColl), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimEBBR_A.Value, True)
    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Body2") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

    'Bolt 1
            If DimENR_L.Value/20 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(-DimENR_CBW.Value, -DimENR_L.Value/20,  -DimENR_CBV.Value+DimENR_HB.Value)
    ' The guard L/20 > 0 holds exactly when L > 0. The 90 degree Z turn points local X along
    ' +Y. Z is HB - CBV, which with the defaults is 0.149225 - 0.0746125 = +0.0746125. That
    ' mirrors Bolt2's -CBV only while HB = 2 * CBV.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 90 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    geom3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimENR_BD.Value/2, DimENR_L.Value/20)

    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Bolt") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

        'Bolt 2
            If DimENR_L.Value/20 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(DimENR_CBW.Value, -DimENR_L.Value/20,  -DimENR_CBV.Value)
    ' Same cylinder as Bolt, placed at the opposite X (+CBW) and at Z = -CBV.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 90 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    geom3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimENR_BD.Value/2, DimENR_L.Value/20)

    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Bolt2") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

        'Bolt 3
            If DimENR_BD.Value/1.5 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(DimEBBR_A.Value/2.4, -DimENR_L.Value/2.5-DimENR_L.Value/24-DimENR_BD.Value/1.5,  DimENR_H.Value/2.3)
    ' Bolt3 to Bolt6 are four heads at X = ±A/2.4 and Z = ±H/2.3, each with radius 0.6 * BD
    ' and length BD/1.5. Y is Body2's outer face moved one head length further. The defaults
    ' give X ±0.03704, Z ±0.05625 and Y = -0.08128 - 0.00847 - 0.00582 = -0.09557. The guard
    ' holds exactly when BD > 0.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 90 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    geom3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimENR_BD.Value*1.2/2,DimENR_BD.Value/1.5)

    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Bolt3") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If


                    'Bolt 4
            If DimENR_BD.Value/1.5 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(DimEBBR_A.Value/2.4, -DimENR_L.Value/2.5-DimENR_L.Value/24-DimENR_BD.Value/1.5,  -DimENR_H.Value/2.3)
    ' Same head, at the +X, -Z corner.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 90 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    geom3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimENR_BD.Value*1.2/2,DimENR_BD.Value/1.5)

    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Bolt4") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

                    'Bolt 5
            If DimENR_BD.Value/1.5 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(-DimEBBR_A.Value/2.4, -DimENR_L.Value/2.5-DimENR_L.Value/24-DimENR_BD.Value/1.5,  -DimENR_H.Value/2.3)
    ' Same head, at the -X, -Z corner.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 90 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    geom3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimENR_BD.Value*1.2/2,DimENR_BD.Value/1.5)

    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Bolt5") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

        'Bolt 6
            If DimENR_BD.Value/1.5 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(-DimEBBR_A.Value/2.4, -DimENR_L.Value/2.5-DimENR_L.Value/24-DimENR_BD.Value/1.5,  DimENR_H.Value/2.3)
    ' Same head, at the -X, +Z corner.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 90 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    geom3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimENR_BD.Value*1.2/2,DimENR_BD.Value/1.5)

    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Bolt6") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

    'Bolt Placement
            If DimEBBR_A.Value/2 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(0, -(DimENR_L.Value/24)/2, (DimENR_HB.Value-DimENR_H.Value)*1.04/2-DimENR_TH.Value/2)
    ' D = (HB - H) * 1.04 sets this block's Z height, and the defaults give D = 0.0206375. The
    ' block spans Y from -L/24 to 0 and X from 0 to A/2. It is centred in Z at D/2 - TH/2 =
    ' -0.0750094.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    placePointBaseColl = New Collection(Of Ingr.SP3D.Common.Middle.Position)

    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/24)/2, -((DimENR_HB.Value-DimENR_H.Value)*1.04)/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/24/2, -((DimENR_HB.Value-DimENR_H.Value)*1.04)/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/24/2, (DimENR_HB.Value-DimENR_H.Value)*1.04/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/24)/2, (DimENR_HB.Value-DimENR_H.Value)*1.04/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/24)/2, -((DimENR_HB.Value-DimENR_H.Value)*1.04)/2, False))
    

    geom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(placePointBaseColl), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimEBBR_A.Value/2, True)
    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("BoltPlacement") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

    'Bolt Placement 2
            If DimEBBR_A.Value/4 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(-DimEBBR_A.Value/2, -(DimENR_L.Value/24)/2, -((DimENR_HB.Value-DimENR_H.Value)*1.04)/2+DimENR_TH.Value/2)
    ' This is BoltPlacement mirrored in Z, centred at TH/2 - D/2 = +0.0750094. Because its
    ' depth is A/4, it spans X from -A/2 to -A/4.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    placePointBaseColl = New Collection(Of Ingr.SP3D.Common.Middle.Position)

    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/24)/2, -((DimENR_HB.Value-DimENR_H.Value)*1.04)/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/24/2, -((DimENR_HB.Value-DimENR_H.Value)*1.04)/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/24/2, (DimENR_HB.Value-DimENR_H.Value)*1.04/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/24)/2, (DimENR_HB.Value-DimENR_H.Value)*1.04/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/24)/2, -((DimENR_HB.Value-DimENR_H.Value)*1.04)/2, False))
    

    geom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(placePointBaseColl), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimEBBR_A.Value/4, True)
    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("BoltPlacement2") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

    'Hub
            If (DimENR_HB.Value-DimENR_H.Value)*1.04 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(0, -DimENR_HU.Value/2, -DimENR_H.Value/2)
    ' The hub is drawn only when HB > H, because D is its length. The 90 degree Y turn maps
    ' local X onto -Z, and the start point is the bottom face at Z = -H/2. The defaults give
    ' radius 0.00635 and length 0.0206375. EvaluateCablePort1 uses the same offset and
    ' rotation moved a further D, so change both together.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 90 * (System.Math.PI / 180), 0)

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    geom3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimENR_HU.Value/2, (DimENR_HB.Value-DimENR_H.Value)*1.04)

    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Hub") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If


                    'Support
            If DimEBBR_A.Value/1.5 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(-(DimEBBR_A.Value/1.5)/2, -DimENR_L.Value/2.5-DimENR_L.Value/24-DimENR_L.Value/6.5/2, (DimENR_H.Value/2)/8)
    ' The support is centred in X with width A/1.5 and extends L/6.5 outward from Body2's
    ' outer face. Its Z centre is raised by H/16. The defaults give Y from -0.08975 to
    ' -0.12101 and a Z centre of 0.00809.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    placePointBaseColl = New Collection(Of Ingr.SP3D.Common.Middle.Position)

    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/6.5)/2, -(DimENR_H.Value/1.5)/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/6.5/2, -(DimENR_H.Value/1.5)/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/6.5/2, DimENR_H.Value/1.5/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/6.5)/2, DimENR_H.Value/1.5/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/6.5)/2, -(DimENR_H.Value/1.5)/2, False))
    

    geom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(placePointBaseColl), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimEBBR_A.Value/1.5, True)
    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Support") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

    'Signal Cable Transform
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(0, DimENR_CBW.Value/1.135-DimENR_L.Value, -DimENR_CBV.Value/3.6)
    ' A 35 degree turn about X tilts every part placed with symbolFinal. The default offset is
    ' (0, 0.02937 - 0.2032, -0.02073) = (0, -0.17383, -0.02073). This step has no guard, so
    ' symbolFinal is always set before the four parts below use it.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(35 * (System.Math.PI / 180), 0, 0)

    symbolFinal = GetTransformationMatrix(symboltempx, symboltempEuler)

    'Start of Construction Geometry Output branch if the output is to be mirrored.
    'Cap
            If DimEBBR_A.Value/3 > 0 Then
    ' Zero offset, so the cap sits at the origin of symbolFinal's frame.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
    ' The 90 degree Z turn lays the octagon's X sweep along local Y.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 90 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    ' Matrix products do not commute, so keep symbolFinal on the left. Every part built this
    ' way moves when symbolFinal changes.
    symbolxMatrix = symbolFinal * symbolxMatrix
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    placePointBaseColl = New Collection(Of Ingr.SP3D.Common.Middle.Position)

        ' This is a regular octagon with side s = A/2.5, whose circumradius is s / (2 * sin
        ' 22.5 degrees). The vertices run from 202.5 to 157.5 degrees in 45 degree steps, and
        ' the ninth point repeats the first to close the shape. The defaults give s = 0.03556,
        ' radius 0.04646 and 0.08585 across flats.
        placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(Math.Cos(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180))))), -(Math.Sin(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))))))
        placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(Math.Sin(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180))))), -(Math.Cos(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))))))
        placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Sin(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))), -(Math.Cos(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))))))
        placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Cos(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))), -(Math.Sin(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))))))
        placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Cos(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))), Math.Sin(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))) ))
        placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Sin(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))), Math.Cos(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))) ))
        placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(Math.Sin(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180))))), Math.Cos(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))) ))
        placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(Math.Cos(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180))))), Math.Sin(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180)))) ))
        placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(Math.Cos(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180))))), -(Math.Sin(22.5 * (Math.PI / 180))*(DimEBBR_A.Value/2.5/(2 * Math.Sin(22.5 * (Math.PI / 180))))) ))
    

    ' The sweep depth is A/3, which is 0.02963 with the defaults.
    geom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(placePointBaseColl), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimEBBR_A.Value/3, True)
    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Cap") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

    'Cap Cover
            If DimEBBR_A.Value/4 > 0 Then
    ' The plate is L/64 thick and H/1.4 tall, centred in X and spanning Y from -L/64 to 0. The
    ' Z term (H/1.27 - H/1.2)/2 is a small downward shift of -0.00297 with the defaults.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(-(DimEBBR_A.Value/4)/2, -(DimENR_L.Value/64)/2, (DimENR_H.Value/1.27-DimENR_H.Value/1.2)/2)
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolxMatrix = symbolFinal * symbolxMatrix
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    placePointBaseColl = New Collection(Of Ingr.SP3D.Common.Middle.Position)

    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/64)/2, -(DimENR_H.Value/1.4)/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/64/2, -(DimENR_H.Value/1.4)/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/64/2, DimENR_H.Value/1.4/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/64)/2, DimENR_H.Value/1.4/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/64)/2, -(DimENR_H.Value/1.4)/2, False))
    

    geom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(placePointBaseColl), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimEBBR_A.Value/4, True)
    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("CapCover") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

    'Hinge
            If DimEBBR_A.Value/3.5 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(-(DimEBBR_A.Value/3.5)/2, 0, DimENR_H.Value/1.3/2.5+DimENR_CBW.Value/4/2)
    ' The hinge has radius CBW/8 and length A/3.5, and its X offset is minus half that length.
    ' Z = H/1.3/2.5 + CBW/8 lifts it one radius above H/1.3/2.5, giving 0.03981 + 0.00417 =
    ' 0.04398 with the defaults.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolxMatrix = symbolFinal * symbolxMatrix
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    geom3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimENR_CBW.Value/4/2, DimEBBR_A.Value/3.5)

    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Hinge") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

    'Support Plate
            If DimEBBR_A.Value/3 > 0 Then
                'Start of Construction Geometry Output branch if the output is to be mirrored.
    symboltempx = New Ingr.SP3D.Common.Middle.Vector(-(DimEBBR_A.Value/3)/2, DimENR_L.Value/5/2+DimEBBR_A.Value/3, -(DimENR_H.Value/2.5)/3)
    ' The plate is L/5 long in Y and A/1.8 tall in Z, swept A/3 along X. Its centre Y of L/10
    ' + A/3 puts its near edge at Y = A/3. The defaults give a centre Y of 0.04995 and a Z of
    ' -0.01725.
    symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0 * (System.Math.PI / 180))

    symbolxMatrix = GetTransformationMatrix(symboltempx, symboltempEuler)
    symbolxMatrix = symbolFinal * symbolxMatrix
    symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

    placePointBaseColl = New Collection(Of Ingr.SP3D.Common.Middle.Position)

    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/5)/2, -(DimEBBR_A.Value/1.8)/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/5/2, -(DimEBBR_A.Value/1.8)/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, DimENR_L.Value/5/2, DimEBBR_A.Value/1.8/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/5)/2, DimEBBR_A.Value/1.8/2, False))
    placePointBaseColl.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimENR_L.Value/5)/2, -(DimEBBR_A.Value/1.8)/2, False))
    

    geom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(placePointBaseColl), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimEBBR_A.Value/3, True)
    geom3d.Transform(symbolxMatrix)

    SimplePhysical.Outputs("Support2") = geom3d
    'End of Construction Geometry Output branch if the output is to be mirrored.
    End If

    Catch ex As System.Exception
        ' A bare Throw rethrows with the original stack trace, so this handler leaves the
        ' error unchanged.
        Throw
    End Try

    End Sub

End Class
