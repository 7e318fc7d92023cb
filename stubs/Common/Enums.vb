' Stand-in for the CAD host's API: the enumerations of the common namespace. The members are the
' names the symbol classes write.

Namespace Ingr.SP3D.Common.Middle

    Public Enum AspectID
        AllAspects
        AnalyticalPhysical
        Axis
        Center
        CenterGravity
        CenterOfGravity
        Datum
        Datums
        Design
        DesignedPhysical
        Detailed
        Graphic
        Graphical
        Graphics
        Leads
        Maintenance
        Neutral
        Operation
        Physical
        Point
        Process
        Reference
        ReferenceGeometry
        Route
        Simple
        SimpleLogical
        SimplePhysical
        Structural
        [Structure]
        Structures
    End Enum

    Public Enum CacheOptionType
        All
        AllMembers
        Assembly
        Cacheable
        Cached
        CacheNonDBdata
        CacheOut
        CatalogAndInstanceData
        CheckExternalDimensions
        DotNetCache
        Dynamic
        IfPhysicalChanges
        NonCacheable
        NonCached
        PartnumberSpecificEquals
        Session
        Simple
        Transient
        UserInput
        Warm
        WhenIdleWorkerThread
        WhenVariableOutputs
    End Enum

    ' Termination classes take the numbers of the 'Piping Termination Class' list in D2L_CD.vb
    ' (0 Flanged, 1 Threaded, 2 Welded, 5 Socket).
    Public Enum PortTerminationClass
        BUTTWELD = 2
        Socket = 5
        TBDSocketWeld
    End Enum

    Public Enum TerminationClassType
        Flanged = 0
    End Enum

End Namespace
