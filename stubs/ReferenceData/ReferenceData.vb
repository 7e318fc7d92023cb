' Stand-in for the CAD host's API: the piping port definition of the catalog and the
' enumerations that the symbol classes test its termination class against. Termination classes
' take the numbers of the 'Piping Termination Class' list in D2L_CD.vb (0 Flanged, 1 Threaded,
' 2 Welded, 5 Socket); plain ends are the class 5 that the other files test for.

Namespace Ingr.SP3D.ReferenceData.Middle

    Public Class PipePortDef
        Public Enum eTerminationClass
            Flange = 0
        End Enum

        Public Property EndPractice As Integer
        Public Property EndPreparation As Integer
        Public Property EndStandard As Integer
        Public Property FlangeOrHubOutsideDiameter As Double
        Public Property FlangeOrHubThickness As Double
        Public Property FlangeOrMechanicalGrooveWidth As Double
        Public Property FlangeProjectionOrSocketOffset As Double
        Public Property FlowDirection As FlowDirection
        Public Property Id As String
        Public Property LinerThicknessAtFaceOfFlange As Double
        Public Property LinerThicknessAtInsideDiameter As Double
        Public Property NPD As NominalDiameter
        Public Property PipingInsideDiameter As Double
        Public Property PipingOutsideDiameter As Double
        Public Property PipingPointBasis As PipingPointBasis
        Public Property PortIndex As Integer
        Public Property PressureRating As Integer
        Public Property RaisedFaceOrSocketDiameter As Double
        Public Property RatingPractice As Integer
        Public Property ReinforcedWallThickness As Double
        Public Property SchedulePractice As Integer
        Public Property ScheduleThickness As Integer
        Public Property SeatingOrGrooveOrSocketDepth As Double
        Public Property TerminationClass As eTerminationClass
        Public Property TerminationSubClass As Integer
        Public Property WallThicknessOrGrooveSetback As Double
    End Class

    Public Class NominalDiameter
        Public Property Size As Double
        Public Property Units As String
    End Class

    ' VB wants one member at least: the first entry of the files' 'Piping Flow Direction' and
    ' 'Piping Point Basis' lists (D2L_CD.vb).
    Public Enum FlowDirection
        Forward = 0
    End Enum

    Public Enum PipingPointBasis
        PipingRefline = 1
    End Enum

    Public Class ProcessDataConstants
        Public Const TerminationClass_SOC As Integer = 5
    End Class

    Public Enum CONNECTION_TERMINATION_TYPE
        SCREWED = 1
    End Enum

    Public Enum DisciplineTerminationClass
        Socket = 5
    End Enum

    Public Enum MemberTerminationClass
        Flange = 0
    End Enum

    Public Enum PortTerminationType
        Flanged = 0
        Socket = 5
    End Enum

    Public Enum TerminatingClass
        TERMINATION_PLAIN_END = 5
    End Enum

    Public Enum TerminationClass
        Flanged = 0
    End Enum

    Public Enum TerminationClassOptions
        tcFlange = 0
    End Enum

    Public Enum TerminationType
        Socket = 5
    End Enum

End Namespace
