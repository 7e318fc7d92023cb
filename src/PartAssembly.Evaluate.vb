''' <summary>
''' This class supports the symbols defined by Dallatia_Elecsymbol.
''' </summary>


Partial Public Class ENRVDeadEndSingleG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition

    ''' <summary>
    ''' Controls creating/evaluating of outputs and collections of outputs for the assembly.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()

        Try
            ' Reference the equipment which will host the assembly.
            _equipment = CType(Me.Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            ' Calculate the assembly outputs.
            If Not Me.DatumPoint1.HasBeenDeletedByUser Then
                ' The output is created only once. On later evaluations it is updated in
                ' place, unless the user has taken control of its behaviour, in which case it
                ' is left as the user set it.
                If Me.DatumPoint1.Output Is Nothing Then
                    Me.DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
                    EvaluateDatumPoint1(Me.DatumPoint1.Output)
                End If
                ' Let's users delete parts of multi-part assemblies when Custom Properties clear the output.
                Me.DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output)
            End If
            ' Same create-or-update rule as DatumPoint1. Once the user deletes the port, it is
            ' never created again.
            If Not Me.CablePort1.HasBeenDeletedByUser Then
                If Me.CablePort1.Output Is Nothing Then
                    Me.CablePort1.Output = CreateCablePort1()
                ElseIf Not Me.IsBehaviorControlledByUser(Me.CablePort1.Output) Then
                    EvaluateCablePort1(Me.CablePort1.Output)
                End If
                ' Let's users delete parts of multi-part assemblies when Custom Properties clear the output.
                Me.CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort1.Output)
            End If

            EvaluateWeightCG(Me.Occurrence)
            
        Catch ex As System.Exception
            ' Rethrown unchanged, with the original stack trace.
            Throw
        End Try

    End Sub


    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim lcablePort As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        lcablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim cablePort As Ingr.SP3D.Common.Middle.BusinessObject = lcablePort

        ' Let the evaluate method set all outputs needed for the CablePort outputs.
        EvaluateCablePort1(cablePort)

        Return cablePort
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim cablePort As Ingr.SP3D.Equipment.Middle.CablePort = CType(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)
        cablePort.PortConstraint.PortPlacementType = Ingr.SP3D.Equipment.Middle.PortPlacementType.InheritFromParent

        Dim symboltempPosition As Ingr.SP3D.Common.Middle.Vector
        Dim symboltempEuler As Ingr.SP3D.Common.Middle.Vector

        ' This is the Hub's start point moved a further D = (HB - H) * 1.04 along -Z. With the
        ' defaults, Z = -0.0646906 - 0.0206375 = -0.0853281, which equals -TH/2. Keep this in
        ' step with the Hub block in ConstructOutputs.
        symboltempPosition = New Ingr.SP3D.Common.Middle.Vector(0, -DimENR_HU.Value/2, -DimENR_H.Value/2-(DimENR_HB.Value-DimENR_H.Value)*1.04)
        ' 90 degrees about Y turns local X onto -Z, so the XAxis used as the normal points
        ' down before the equipment matrix is applied.
        symboltempEuler = New Ingr.SP3D.Common.Middle.Vector(0, 90 * (System.Math.PI / 180), 0)

        ' Set the port location with respect to the equipment origin.
        Dim portLocationOrientation As Ingr.SP3D.Common.Middle.Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(symboltempPosition, symboltempEuler), Ingr.SP3D.Common.Middle.Matrix4X4)

        cablePort.Location = portLocationOrientation.Origin
        cablePort.NormalVector = portLocationOrientation.XAxis
    End Sub

    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim location As New Ingr.SP3D.Common.Middle.Position(0, 0, 0)
        Dim datumPointShape As Ingr.SP3D.Equipment.Middle.GenericShape = CreateDatumShape("DatumPoint1", Ingr.SP3D.Common.Middle.AspectID.Graphic, Ingr.SP3D.Equipment.Middle.Services.AxisDirection.XAxis, location, False)
        Dim datumPoint As Ingr.SP3D.Common.Middle.BusinessObject = datumPointShape

        ' Let the evaluate method set all outputs needed for the shape outputs.
        EvaluateDatumPoint1(datumPoint)

        Return datumPoint
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim datumPoint As Ingr.SP3D.Equipment.Middle.GenericShape
        datumPoint = CType(businessObject, Ingr.SP3D.Equipment.Middle.GenericShape)

        ' Every evaluation puts the datum back at the parent's origin (0, 0, 0).
        Dim newPosition As New Ingr.SP3D.Common.Middle.Position(0, 0, 0)
        SetChildPositonRelativeToParent(datumPoint, newPosition)
    End Sub

    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
