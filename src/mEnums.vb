''' <summary>
''' Declares the enumerations that name the option sets used elsewhere: nozzle, flange, baffle,
''' support, tube-layout, head, gasket, unit, view and pipe-schedule choices. Their integer values
''' are what gets stored and compared, so each member keeps its number only while earlier members
''' stay in place. A second module holds the one shared conversion constant between millimetres and
''' inches.
''' </summary>
Friend Module mEnums

    ''' <summary>
    ''' Numbering starts at 1, so an uninitialised variable of this type (value 0) matches no
    ''' member.
    ''' </summary>
    Public Enum eTLineOrientation
        eTLHorizontal = 1
        eTLVertical
    End Enum

    ''' <summary>
    ''' Members count up from 0, so nNeckAndFlange is also the value of an unset variable and
    ''' nSTypeOversize is 8.
    ''' </summary>
    Public Enum eNozzleType
        nNeckAndFlange = 0
        nLFWN
        nHType
        nSType
        nFullCoupling
        nNeckOnly
        nFlangeOnly
        nOpening
        nSTypeOversize
    End Enum

    Public Enum ePassType
        eQuadrant = 1
        eMixed
        eRibbon
    End Enum
    Public Enum eNozzleWeldedTo
        eNWNone = 0
        eNWCylinder
        eNWDishedHead
        eNWCone
    End Enum

    Public Enum eNozzlePosition
        pUnused = 0
        pTubeStationary
        pTubeRear
        pShellStationary
        pShellRear
        pShellBothEnds
        pShellCentral
    End Enum

    Public Enum eNozzleSetType
        sUnused = 0
        sSetIn
        sSetOn
        sSetThrough
    End Enum

    ''' <summary>
    ''' Implicit numbering runs fUnused 0 through f11Optional 19, and the B16.5 members follow from
    ''' 20.
    ''' </summary>
    Public Enum eFlangeType
        fUnused = 0
        f1Loose
        f1aLoose
        f2Loose
        f2aLoose
        f3Loose
        f3aLoose
        f4Loose
        f4aLoose
        f5Integral
        f6Integral
        f6aIntegral
        f7Integral
        f8loose
        f8aLoose
        f9Loose
        f9aLoose
        f10Optional
        f10aOptional
        f11Optional

        ' 3/4/2013: Added for ASME B16.5 pipe flanges for AES
        fB165WeldingNeck
        ''' <summary>
        ''' Counting on from fB165WeldingNeck at 20, this is 21 and fB1647SeriesB ends the list at
        ''' 26; inserting a member above any of them renumbers every later one.
        ''' </summary>
        fB165SlipOn
        fB165Lapped
        fB165Threaded
        fB165Socket
        fB1647SeriesA
        fB1647SeriesB

    End Enum
    Public Enum eSealingStripOrientation
        ssRadial = 1
        ssParallelBaffleCut
    End Enum

    Public Enum ePassLayoutType
        lZero = 0
        lOne
        lTwo
        lThree
        lFour
    End Enum

    ''' <summary>
    ''' bUnused here and in eBaffleFullOrHalf are both 0, but they are distinct members and must be
    ''' qualified by their enum name.
    ''' </summary>
    Public Enum eBaffleType
        bUnused = 0
        bSingleSeg
        bDoubleSeg
        bUnbaffled
        bRodBaffles
        bDblSeg
        bGrooved
        bDis
        bGroovedDis
        bGrooves
        bDiss
        bGrooveDiss
        bGroovesDiss
        bLong
        bImpingement
        bLongitudinal
    End Enum

    Public Enum eSupportType
        eHorizontal = 0
        eVertical = 1
    End Enum

    ''' <summary>
    ''' With no explicit start, sCylinder is 0 and sShellOutletPort is 4.
    ''' </summary>
    Public Enum eSupportWeldedTo
        sCylinder
        sShellInlet
        sShellOutlet
        sShellInletPort
        sShellOutletPort
    End Enum

    Public Enum eSsJointType
        jUW132a = 0
        jUW132c
        jUW133a
        jUW133c
    End Enum

    Public Enum eBaffleOrienatation
        bPerpendicular = 0
        bParallel
    End Enum

    Public Enum eBaffleFullOrHalf
        bUnused = 0
        bFull
        bTop
        bbottom
    End Enum


    Public Enum eBaffleSupportCutOrientation
        eBSNone = 1
        eBSHorizontal
        eBSVertical
    End Enum


    ''' <summary>
    ''' Each value is the layout angle in degrees, so members can be used directly as angles;
    ''' declaration order has no effect on the values.
    ''' </summary>
    Public Enum eTubeLayoutAngle
        eTriangular = 30
        eRotatedTriangular = 60
        eSquare = 90
        eRotatedSquare = 45
    End Enum

    Public Enum eTubeLineOrientation
        lTLRow = 1
        lTLColumn
    End Enum

    Public Enum eDishedHeadType
        DHType_Elliptical = 0
        DHType_Torispherical
        DHType_Hemispherical
        DHType_Kloepper
        DHType_Korbbogen
    End Enum
    Public Enum eFlatHeadType
        fUG34e = 0
        fUG34f
        fUG34g
        fUG34h
        fUG34i
    End Enum
    Public Enum eGasketFacingType
        gRecessed = 0
        gRaisedFace
        gFlatFace
        gTongue
        gGrooved
        gRingType
        gRTJ
    End Enum

    ''' <summary>
    ''' Start modes of STDrawings.Display; GraphicalLayout is the plain redraw (0).
    ''' </summary>
    Public Enum Views
        GraphicalLayout = 0
    End Enum

    ''' <summary>
    ''' Unit system of Details.Units, as SPDataset.ExchangerUnits gives it: 1 SI, 2 US (English,
    ''' lengths in inches), 3 Metric.
    ''' </summary>
    Public Enum eUnits
        ''' <summary>
        ''' English and Inch share the value 2, so they compare equal and converting 2 back to a
        ''' name yields only one of them. No member has the value 1.
        ''' </summary>
        English = 2
        Inch = 2
        eM = 3
    End Enum

    ''' <summary>
    ''' Head type of a nozzle dome, as SPNozzleDome.DomeType holds it; 0 is no dome.
    ''' </summary>
    Public Enum DomeTypes
        None = 0
        dtTorispherical
        dtEllipsoidal
        dtHemispherical
        dtBarrel
        dtCircular
        dtConical
        dtEdisonWeld
    End Enum

    ''' <summary>
    ''' Pipe schedule of a nozzle wall, as SPNozzle.WallThickness holds it; 0 is a wall given by
    ''' its thickness.
    ''' </summary>
    Public Enum eNozzleWallThickness
        ''' <summary>
        ''' Numbering starts at 1, so the schedules run from nSC5S at 1 to nSCXXS at 15.
        ''' </summary>
        nSC5S = 1
        nSC10S
        nSC10
        nSC20
        nSC30
        nSCSTD
        nSC40
        nSC60
        nSCXS
        nSC80
        nSC100
        nSC120
        nSC140
        nSC160
        nSCXXS
    End Enum

End Module

Module mSTDrawingConstants
    ''' <summary>
    ''' Divide a millimetre length by this to get inches, for example 50.8 / 25.4 = 2.
    ''' </summary>
    Public Const mm_Per_Inch As Single = 25.4
End Module
