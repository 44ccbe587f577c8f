' Holds the full data model of one heat exchanger and hands its parts to callers by name. The
' parts include shell and head cylinders, tubesheets, flanges, nozzles, supports, tube-layout
' items, dimensions and weights. Construction builds every fixed part up front and links shared
' objects, such as the tubes object into the baffles object, so lookups of fixed parts find
' objects already in place. The default Component property maps a colon-separated name to one of
' those parts, creating flanges, supports, expansion joints and nozzles on first request and
' keeping them in lists or a keyed dictionary for later calls. Setting ExchangerType parses the
' type code into front, shell and rear types and head flags on the shared exchanger object.
' ExchangerDimensions multiplies values by 1000 on the way in and divides by 1000 on the way out.
Option Strict Off
Option Explicit On

Imports System.Linq
Imports ATVDB2Exchanger.TubeLayout
Imports ATVTubeLayoutDataEditor
Imports System.Runtime.InteropServices
Imports LorreVio.STDrawings

''' <summary>
''' Exposed to COM under this ProgId, so late-bound clients can create the dataset by name. The
''' public constructor runs Class_Initialize, which must complete before any property is used,
''' because the getters hand out objects built there.
''' </summary>
<ProgId("SPDataset_NET.SPDataset")>
Public Class SPDataset

    ''' <summary>
    ''' Selects which figure ExchangerWeightsAndVolumes reads or writes. The first five entries map
    ''' to totals on the weights object. The five assembly entries read back as 0 and store nothing
    ''' when written.
    ''' </summary>
    Public Enum eWeightsAndVolumes
        wvShellsideInternalVolume 'ft3
        wvChannelsideInternalVolume 'ft3
        wvUnitEmptyWeight 'lb or kg
        wvUnitFloodedWeight 'lb or kg
        wvBundleWeight 'lb or kg
        wvInletChannelAssemblyWeight
        wvShellAssemblyWeight
        wvShellCoverAssemblyWeight
        wvFloatingHeadAssemblyWeight
        wvOutletChannelAssemblyWeight
    End Enum

    ''' <summary>
    ''' Default property, so callers can index the dataset directly with a component name. The name
    ''' picks one fixed part, or finds or creates a member of a collection, and several names share
    ''' one object. Getting a part can also change state: head lookups set FlatHead from the name,
    ''' and the outlet channel cylinder is forced to tube side. A name that matches no case is
    ''' treated as a nozzle part and needs both sComponentType and iNozzlePosition; without both,
    ''' the result is Nothing.
    ''' </summary>
    Default _
             Public ReadOnly Property Component(sComponentName As String, Optional sComponentType As Object=Nothing, Optional iNozzlePosition As Object=Nothing, Optional vExt As Object=Nothing) As _ISPData
        Get
            'Define parameter unit system.
            Dim sCompExt As String
            ' An omitted vExt adds nothing to the key. Otherwise its string form is appended to
            ' nozzle keys, so one nozzle name can exist separately for each extension.
            If IsNothing(vExt) Then
                sCompExt = ""
            Else
                sCompExt = CStr(vExt)
            End If

            'To call this proc, one must know the component name, component type and the nozzle position
            Dim vReturn As Object 'This variable is used to hold the component to be returned.
            Dim strReturn As String
            Dim colNozzles As List(Of SPNozzle)
            Dim oNozzle As SPNozzle
            Dim oFlange As SPFlange
            'Type of component determines which component object to return.
            Select Case sComponentName
                Case "General:Tubesheet:Inlet"
                    vReturn = m_InletTubeSheet
                    strReturn = "Inlet tubesheet"
                Case "General:Tubesheet:Outlet"
                    vReturn = m_OutletTubeSheet
                    strReturn = "Outlet tubesheet"

                ' Both floating tubesheet names return the outlet tubesheet object, so edits made
                ' through any of these three names land on one plate.
                Case "Floating Head:Tubesheet:Floating"
                    vReturn = m_OutletTubeSheet
                    strReturn = "Outlet tubesheet"

                Case "Tube Bundle:Tubesheet:Floating"
                    vReturn = m_OutletTubeSheet
                    strReturn = "Outlet tubesheet"

                Case "Girth Flange:Bolted Cover:Inlet Channel:Bolted Cover"
                    vReturn = m_InletCoverPlate
                    strReturn = "Inlet channel cover plate"
                Case "Girth Flange:Bolted Cover:Outlet Channel:Bolted Cover"
                    vReturn = m_OutletCoverPlate
                    strReturn = "Outlet channel cover plate"

                ' The inlet dished-head object serves both flat and dished inlet heads. This
                ' lookup sets FlatHead True and the dished lookup further down sets it False, so
                ' whichever name was used last decides the shape. The front digit of ExchangerType
                ' also writes this flag.
                Case "Inlet Channel:Flat Head:Inlet Channel"
                    vReturn = m_BTypeHead
                    m_BTypeHead.FlatHead = True
                    strReturn = "Inlet flat head"
                ' Three outlet-side flat names share the outlet dished-head object and switch it
                ' to flat. The matching dished names below switch it back, and the rear digit of
                ' ExchangerType writes the same flag.
                Case "Outlet Channel:Flat Head:Outlet Channel", "Shell Cover:Flat Head:Shell Cover", "Shell:Flat Head:Shell"
                    vReturn = m_MTypeHead
                    m_MTypeHead.FlatHead = True
                    strReturn = "Outlet flat head"
                Case "Inlet Channel:Cylinder:Inlet Channel"
                    vReturn = m_StatHead
                    strReturn = "Inlet channel"
                ' The small and large inlet cylinders are sub-objects of the V-type inlet head.
                ' They are created in Class_Initialize, which is why they can be read here without
                ' a null check.
                Case "Inlet Channel:Cylinder:Small Inlet Channel"
                    vReturn = m_VTypeInlet.SmallCylinder
                    strReturn = "Inlet channel small cone cylinder"
                Case "Inlet Channel:Cylinder:Large Inlet Channel"
                    vReturn = m_VTypeInlet.LargeCylinder
                    strReturn = "Inlet channel large cone cylinder"
                Case "Shell:Cylinder:Shell Outlet Port"
                    vReturn = m_ShellOutletCylinder
                    strReturn = "Shell outlet"
                Case "Shell:Cylinder:Shell Inlet Port"
                    vReturn = m_ShellInletCylinder
                    strReturn = "Shell inlet"
                Case "Outlet Channel:Cylinder:Outlet Channel"
                    ' Every get of the outlet channel overwrites its process side with tube side,
                    ' whatever was stored before.
                    vReturn = m_RearHead
                    m_RearHead.ProcessSide = eSPProcessSide.pTubeSide
                    strReturn = "Outlet channel"
                Case "Outlet Channel:Cylinder:Small Outlet Channel"
                    vReturn = m_VTypeOutlet.SmallCylinder
                    strReturn = "Outlet channel small cone cylinder"
                Case "Outlet Channel:Cylinder:Large Outlet Channel"
                    vReturn = m_VTypeOutlet.LargeCylinder
                    strReturn = "Outlet channel large cone cylinder"
                ' Shell and kettle-shell names both return m_Shell; the separate kettle cylinder
                ' is reached only through KettleCylinder.
                Case "Shell:Cylinder:Shell", "Shell Kettle:Cylinder:Shell Kettle"
                    vReturn = m_Shell
                    strReturn = "Shell"
                Case "Shell Cover:Cylinder:Shell Cover"
                    vReturn = m_ShellCover
                    strReturn = "Shell cover"
                Case "Shell:Dished Head:Shell", "Shell Cover:Dished Head:Shell Cover", "Outlet Channel:Dished Head:Outlet Channel"
                    vReturn = m_MTypeHead
                    m_MTypeHead.FlatHead = False
                    strReturn = "Outlet channel"
                Case "Inlet Channel:Dished Head:Inlet Channel"
                    vReturn = m_BTypeHead
                    m_BTypeHead.FlatHead = False
                    strReturn = "Inlet channel"
                ' Both floating-head dish names return the one floating dish object.
                Case "Floating Head:Dished Cover", "Floating Head:Floating Head Dish"
                    vReturn = m_FloatingDish
                    strReturn = "Floating dish"
                ' Each get of the inlet cone resets SmallDiameterAtRearHeadEnd to False. The
                ' outlet cone on the next case is returned without any change.
                Case "Inlet Channel:Cone:Inlet Channel"
                    vReturn = m_VTypeInlet.ChannelCone
                    m_VTypeInlet.ChannelCone.SmallDiameterAtRearHeadEnd = False
                Case "Outlet Channel:Cone:Outlet Channel"
                    vReturn = m_VTypeOutlet.ChannelCone
                ' As with the inlet channel cone, getting the shell inlet cone resets
                ' SmallDiameterAtRearHeadEnd to False each time.
                Case "Shell:Cone:Shell Inlet"
                    vReturn = m_ShellInletCone
                    m_ShellInletCone.SmallDiameterAtRearHeadEnd = False
                    strReturn = "Shell inlet cone"
                Case "Shell:Cone:Shell Outlet"
                    vReturn = m_ShellOutletCone
                    strReturn = "Shell outlet cone"
                ' Supports are found by comparing ComponentName across the shared support list.
                ' The loop does not stop at a hit, so if two supports share a name, the later one
                ' is returned. With no hit, a new support is created, marked fixed or sliding from
                ' the requested name, and appended.
                Case "Shell:Saddle Support:Shell Fixed", "Shell:Saddle Support:Shell Sliding"
                    Dim i As Short
                    For i = 0 To m_colSupports.Count - 1
                        Dim objSupport As _ISPComponent = m_colSupports.Item(i)
                        If objSupport.ComponentName = sComponentName Then
                            vReturn = m_colSupports.Item(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        vReturn = New SPSupport()
                        Select Case sComponentName
                            Case "Shell:Saddle Support:Shell Fixed"
                                vReturn.Fixed = True
                            Case "Shell:Saddle Support:Shell Sliding"
                                vReturn.Fixed = False
                        End Select
                        m_colSupports.Add(vReturn)
                    End If
                ' Vertical supports use the same list and the same search as saddle supports. A
                ' newly created vertical support gets no Fixed setting.
                Case "Shell:Vertical Support:1", "Shell:Vertical Support:2", "Shell:Vertical Support:3", "Shell:Vertical Support:4"
                    Dim i As Short
                    For i = 0 To m_colSupports.Count - 1
                        Dim objSupport As _ISPComponent = m_colSupports.Item(i)
                        If objSupport.ComponentName = sComponentName Then
                            vReturn = m_colSupports.Item(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        vReturn = New SPSupport()
                        m_colSupports.Add(vReturn)
                    End If
                ' Expansion joints are kept in an Object list, so each item is cast to the
                ' component interface before its name is compared. A joint that is not found is
                ' created and appended.
                Case "Shell:Expansion Joint:1", "Shell:Expansion Joint:2", "Shell:Expansion Joint:3", "Shell:Expansion Joint:4"
                    Dim i As Short
                    For i = 0 To m_colExpansionJoints.Count - 1
                        Dim objExpansionJoint As _ISPComponent = CType(m_colExpansionJoints(i), _ISPComponent)
                        If objExpansionJoint.ComponentName = sComponentName Then
                            vReturn = m_colExpansionJoints.Item(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        vReturn = New SPExpansionJoint()
                        m_colExpansionJoints.Add(vReturn)
                    End If
                ' These names return single objects built in Class_Initialize; nothing is created
                ' here.
                Case "Tube Bundle:Tube Cage"
                    vReturn = m_ExchBaffles
                Case "Tube Bundle:Tubes"
                    vReturn = m_ExchTubes
                Case "Data Review"
                    vReturn = m_ExchProcess
                Case "Weir Plate"
                    vReturn = m_WeirPlate
                Case "Thermosyphon"
                    vReturn = m_Thermosyphon
                Case "General Data"
                    vReturn = m_ExchGeneralData

                ' Each girth-flange case first searches every stored flange by ComponentName, then
                ' creates one under a fixed dictionary key. Dictionary.Add throws
                ' ArgumentException if that key already holds a flange, so a second creation under
                ' the same key succeeds only if the search found nothing stored there.
                Case "Girth Flange:Flange:Inlet Channel:Bolted Cover"
                    Dim i As Short
                    For i = 0 To m_colFlanges.Count - 1
                        Dim objFlange As _ISPComponent = m_colFlanges.Values(i)
                        If objFlange.ComponentName = sComponentName Then
                            vReturn = m_colFlanges.Values(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        oFlange = New SPFlange
                        ' The new flange is tied to the stationary head cylinder object current at
                        ' this moment, and is given no process side.
                        oFlange.Cylinder = m_StatHead
                        oFlange.ProcessSide = eSPProcessSide.pNone
                        m_colFlanges.Add("INLET_AT_COVER", oFlange)
                        vReturn = oFlange
                    End If
                Case "Girth Flange:Flange:Inlet Channel:Inlet Tubesheet"
                    Dim i As Short
                    For i = 0 To m_colFlanges.Count - 1
                        Dim objFlange As _ISPComponent = m_colFlanges.Values(i)
                        If objFlange.ComponentName = sComponentName Then
                            vReturn = m_colFlanges.Values(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        oFlange = New SPFlange
                        oFlange.Cylinder = m_StatHead
                        oFlange.ProcessSide = eSPProcessSide.pNone
                        ' Unlike the cover-end flange, this one is created with
                        ' HubAtStationaryHead set.
                        oFlange.HubAtStationaryHead = True
                        m_colFlanges.Add("INLET_AT_TUBESHEET", oFlange)
                        vReturn = oFlange
                    End If
                Case "Girth Flange:Flange:Shell:Inlet Tubesheet"
                    Dim i As Short
                    For i = 0 To m_colFlanges.Count - 1
                        Dim objFlange As _ISPComponent = m_colFlanges.Values(i)
                        If objFlange.ComponentName = sComponentName Then
                            vReturn = m_colFlanges.Values(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        oFlange = New SPFlange
                        oFlange.Cylinder = m_StatHead
                        oFlange.ProcessSide = eSPProcessSide.pTubeSide
                        m_colFlanges.Add("SHELL_AT_INLET_TUBESHEET", oFlange)
                        vReturn = oFlange
                    End If
                ' Two names lead to this case. After the name search, an existing SHELL_AT_OUTLET
                ' entry is reused even if its ComponentName differs. Both names therefore resolve
                ' to one flange, and the Add below never meets that key twice.
                Case "Girth Flange:Flange:Shell:Outlet Channel", "Girth Flange:Flange:Outlet Channel"
                    Dim i As Short
                    For i = 0 To m_colFlanges.Count - 1
                        Dim objFlange As _ISPComponent = m_colFlanges.Values(i)
                        If objFlange.ComponentName = sComponentName Then
                            vReturn = m_colFlanges.Values(i)
                        End If
                    Next i
                    If vReturn Is Nothing AndAlso m_colFlanges.ContainsKey("SHELL_AT_OUTLET") Then
                        vReturn = m_colFlanges("SHELL_AT_OUTLET")
                    End If
                    If vReturn Is Nothing Then
                        oFlange = New SPFlange
                        ' Created on the shell cylinder, with tube side and the hub flag set.
                        oFlange.Cylinder = m_Shell
                        oFlange.ProcessSide = eSPProcessSide.pTubeSide
                        oFlange.HubAtStationaryHead = True
                        m_colFlanges.Add("SHELL_AT_OUTLET", oFlange)
                        vReturn = oFlange
                    End If
                Case "Girth Flange:Flange:Shell:Shell Cover"
                    Dim i As Short
                    For i = 0 To m_colFlanges.Count - 1

                        Dim objFlange As _ISPComponent = m_colFlanges.Values(i)
                        If objFlange.ComponentName = sComponentName Then
                            vReturn = m_colFlanges.Values(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        oFlange = New SPFlange
                        oFlange.Cylinder = m_Shell
                        oFlange.ProcessSide = eSPProcessSide.pTubeSide
                        oFlange.HubAtStationaryHead = True
                        m_colFlanges.Add("SHELL_AT_SHELL_COVER", oFlange)
                        vReturn = oFlange
                    End If
                ' The shell-cover flange is attached to the rear head cylinder, not to
                ' m_ShellCover. Replacing RearHeadCylinder therefore changes what a flange created
                ' here afterwards points to.
                Case "Girth Flange:Flange:Shell Cover"
                    Dim i As Short
                    For i = 0 To m_colFlanges.Count - 1
                        Dim objFlange As _ISPComponent = m_colFlanges.Values(i)
                        If objFlange.ComponentName = sComponentName Then
                            vReturn = m_colFlanges.Values(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        oFlange = New SPFlange
                        oFlange.Cylinder = m_RearHead
                        oFlange.ProcessSide = eSPProcessSide.pTubeSide
                        m_colFlanges.Add("SHELL_COVER_AT_SHELL", oFlange)
                        vReturn = oFlange
                    End If
                Case "Girth Flange:Flange:Outlet Channel:Bolted Cover"
                    Dim i As Short
                    For i = 0 To m_colFlanges.Count - 1
                        Dim objFlange As _ISPComponent = m_colFlanges.Values(i)
                        If objFlange.ComponentName = sComponentName Then
                            vReturn = m_colFlanges.Values(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        oFlange = New SPFlange
                        oFlange.Cylinder = m_RearHead
                        oFlange.ProcessSide = eSPProcessSide.pNone
                        oFlange.HubAtStationaryHead = True
                        m_colFlanges.Add("OUTLET_AT_COVER", oFlange)
                        vReturn = oFlange
                    End If
                ' Created on the shell cylinder with no process side, keyed as OUTLET_AT_SHELL.
                Case "Girth Flange:Flange:Outlet Channel:Shell"
                    Dim i As Short
                    For i = 0 To m_colFlanges.Count - 1
                        Dim objFlange As _ISPComponent = m_colFlanges.Values(i)
                        If objFlange.ComponentName = sComponentName Then
                            vReturn = m_colFlanges.Values(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        oFlange = New SPFlange
                        oFlange.Cylinder = m_Shell
                        oFlange.ProcessSide = eSPProcessSide.pNone
                        oFlange.HubAtStationaryHead = True
                        m_colFlanges.Add("OUTLET_AT_SHELL", oFlange)
                        vReturn = oFlange
                    End If
                Case "Girth Flange:Flange:Outlet Channel:Outlet Tubesheet"
                    Dim i As Short
                    For i = 0 To m_colFlanges.Count - 1
                        Dim objFlange As _ISPComponent = m_colFlanges.Values(i)
                        If objFlange.ComponentName = sComponentName Then
                            vReturn = m_colFlanges.Values(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        oFlange = New SPFlange
                        oFlange.Cylinder = m_RearHead
                        oFlange.ProcessSide = eSPProcessSide.pNone
                        oFlange.HubAtStationaryHead = True
                        m_colFlanges.Add("OUTLET_AT_TUBESHEET", oFlange)
                        vReturn = oFlange
                    End If
                ' The floating-head flange and the backing ring are given no cylinder, process
                ' side or hub flag here; they keep whatever SPFlange starts with.
                Case "Floating Head:Floating Head Flange"
                    Dim i As Short
                    For i = 0 To m_colFlanges.Count - 1
                        Dim objFlange As _ISPComponent = m_colFlanges.Values(i)
                        If objFlange.ComponentName = sComponentName Then
                            vReturn = m_colFlanges.Values(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        oFlange = New SPFlange
                        m_colFlanges.Add("FLOATING_HEAD_FLANGE", oFlange)
                        vReturn = oFlange
                    End If
                Case "Floating Head:Floating Head Backing Ring"
                    Dim i As Short
                    For i = 0 To m_colFlanges.Count - 1
                        Dim objFlange As _ISPComponent = m_colFlanges.Values(i)
                        If objFlange.ComponentName = sComponentName Then
                            vReturn = m_colFlanges.Values(i)
                        End If
                    Next i
                    If vReturn Is Nothing Then
                        oFlange = New SPFlange
                        m_colFlanges.Add("SPLIT_BACKING_RING", oFlange)
                        vReturn = oFlange
                    End If

                ' Any other name is read as a nozzle or as one of its parts. The position argument
                ' picks which of the three nozzle lists is searched and extended.
                Case Else
                    'Only nozzles can initialize
                    If Not IsNothing(sComponentType) And Not IsNothing(iNozzlePosition) Then
                        'Select the appropriate collection of nozzles
                        Select Case iNozzlePosition
                            Case eNozzlePosition.pTubeStationary
                                colNozzles = m_colStatHeadNozzles
                            Case eNozzlePosition.pTubeRear
                                colNozzles = m_colRearHeadNozzles
                            Case eNozzlePosition.pShellStationary
                                colNozzles = m_colShellNozzles
                        End Select

                        Dim sKeyName As String
                        Dim o As _ISPComponent
                        Dim i As Short
                        ' The key is the bare nozzle name. Each part type strips a fixed count of
                        ' trailing characters before the extension is appended. For example, a
                        ' 25-character name of type Nozzle Flange keeps its first 11 characters,
                        ' and with vExt 2 it becomes a 12-character key ending in 2. A name
                        ' shorter than the stripped count makes Mid raise an ArgumentException.
                        Select Case sComponentType
                            Case "Nozzle", "Coupling"
                                sKeyName = sComponentName & sCompExt
                            Case "Nozzle Flange"
                                sKeyName = Mid(sComponentName, 1, Len(sComponentName) - 14) & sCompExt
                            Case "Nozzle Pad"
                                sKeyName = Mid(sComponentName, 1, Len(sComponentName) - 11) & sCompExt
                            Case "Bolted Cover"
                                sKeyName = Mid(sComponentName, 1, Len(sComponentName) - 13) & sCompExt
                            Case "Vapour Belt"
                                sKeyName = Mid(sComponentName, 1, Len(sComponentName) - 12) & sCompExt
                            Case "Nozzle Dome"
                                sKeyName = Mid(sComponentName, 1, Len(sComponentName) - 12) & sCompExt
                        End Select

                        ' A nozzle matches if its own name, or the name of its flange, pad, bolted
                        ' cover, belt or dome, equals the key. The loop does not stop early, so
                        ' the last matching nozzle wins. Every stored nozzle must have all five
                        ' parts set, because each of them is read here.
                        For i = 0 To colNozzles.Count - 1
                            'Try to find it in the collection
                            o = colNozzles.Item(i)
                            If o.ComponentName = sKeyName Then
                                oNozzle = colNozzles.Item(i)
                            End If
                            o = colNozzles.Item(i).NozzleFlange
                            If o.ComponentName = sKeyName Then
                                oNozzle = colNozzles.Item(i)
                            End If
                            o = colNozzles.Item(i).NozzlePad
                            If o.ComponentName = sKeyName Then
                                oNozzle = colNozzles.Item(i)
                            End If
                            o = colNozzles.Item(i).BoltedCover
                            If o.ComponentName = sKeyName Then
                                oNozzle = colNozzles.Item(i)
                            End If
                            o = colNozzles.Item(i).Belt
                            If o.ComponentName = sKeyName Then
                                oNozzle = colNozzles.Item(i)
                            End If
                            o = colNozzles.Item(i).Dome
                            If o.ComponentName = sKeyName Then
                                oNozzle = colNozzles.Item(i)
                            End If
                        Next i

                        ' A nozzle not yet in the list is built with all five parts, so that later
                        ' searches can read them. It is then tied to the cylinder and process side
                        ' that match its position and appended.
                        If oNozzle Is Nothing Then
                            oNozzle = New SPNozzle
                            oNozzle.NozzleFlange = New SPFlange
                            oNozzle.NozzlePad = New SPNozzlePad
                            oNozzle.BoltedCover = New SPPlate
                            oNozzle.Belt = New SPBelt
                            oNozzle.Dome = New SPNozzleDome

                            Select Case iNozzlePosition
                                Case eNozzlePosition.pTubeStationary
                                    oNozzle.Cylinder = m_StatHead
                                    oNozzle.ProcessSide = eSPProcessSide.pTubeSide
                                Case eNozzlePosition.pTubeRear
                                    oNozzle.Cylinder = m_RearHead
                                    oNozzle.ProcessSide = eSPProcessSide.pTubeSide
                                Case eNozzlePosition.pShellStationary
                                    oNozzle.Cylinder = m_Shell
                                    oNozzle.ProcessSide = eSPProcessSide.pShellside
                            End Select

                            colNozzles.Add(oNozzle)
                        End If
                        ' The returned object depends on the type. Nozzle, coupling, pad and
                        ' vapour belt return the nozzle itself, while flange, bolted cover and
                        ' dome return that part. A type outside the list keeps the nozzle set on
                        ' this line.
                        vReturn = oNozzle
                        Select Case sComponentType
                            Case "Nozzle", "Coupling"
                                vReturn = oNozzle
                            Case "Nozzle Flange"
                                vReturn = oNozzle.NozzleFlange
                                ' Asking for the flange marks the owning nozzle as having flange
                                ' data supplied.
                                oNozzle.FlangeDataSupplied = True
                            Case "Nozzle Pad"
                                vReturn = oNozzle
                            Case "Bolted Cover"
                                vReturn = oNozzle.BoltedCover
                            Case "Vapour Belt"
                                vReturn = oNozzle
                            Case "Nozzle Dome"
                                vReturn = oNozzle.Dome
                        End Select
                    End If
            End Select

            ' vReturn is typed Object and Option Strict is Off, so it is converted to _ISPData at
            ' run time. An object that does not implement that interface raises
            ' InvalidCastException, and an unmatched name returns Nothing.
            Component = vReturn
            'Return the control variables to their original value
            colNozzles = Nothing
            oNozzle = Nothing
            oFlange = Nothing
        End Get
    End Property


    ''' <summary>
    ''' These Friend accessors return the same fields that Component reads and flags, so other
    ''' classes in the assembly work on the parts Component hands out.
    ''' </summary>
    Friend ReadOnly Property InletTubeSheet() As SPPlate
        Get
            Return m_InletTubeSheet
        End Get
    End Property

    Friend ReadOnly Property OutletTubesheet() As SPPlate
        Get
            Return m_OutletTubeSheet
        End Get
    End Property

    Friend ReadOnly Property InletCoverPlate() As SPPlate
        Get
            Return m_InletCoverPlate
        End Get
    End Property

    Friend ReadOnly Property OutletCoverPlate() As SPPlate
        Get
            Return m_OutletCoverPlate
        End Get
    End Property

    ''' <summary>
    ''' The only writable cylinder accessor. Rear-end flanges and tube-rear nozzles created after a
    ''' change attach to the new object; ones already created keep the cylinder they were given.
    ''' </summary>
    Friend Property RearHeadCylinder() As SPCylinder
        Get
            Return m_RearHead
        End Get
        Set(Value As SPCylinder)
            m_RearHead = Value
        End Set
    End Property

    Friend ReadOnly Property StationaryHeadCylinder() As SPCylinder
        Get
            Return m_StatHead
        End Get
    End Property

    Friend ReadOnly Property ShellCylinder() As SPCylinder
        Get
            Return m_Shell
        End Get
    End Property

    Friend ReadOnly Property ShellCoverCylinder() As SPCylinder
        Get
            Return m_ShellCover
        End Get
    End Property

    Friend ReadOnly Property ShellInletCylinder() As SPCylinder
        Get
            Return m_ShellInletCylinder
        End Get
    End Property

    Friend ReadOnly Property ShellOutletCylinder() As SPCylinder
        Get
            Return m_ShellOutletCylinder
        End Get
    End Property

    Friend ReadOnly Property InletChannelDishedHead() As SPDishedHead
        Get
            Return m_BTypeHead
        End Get
    End Property

    Friend ReadOnly Property OutletChannelDishedHead() As SPDishedHead
        Get
            Return m_MTypeHead
        End Get
    End Property

    Friend ReadOnly Property FloatingDish() As SPDishedHead
        Get
            Return m_FloatingDish
        End Get
    End Property

    Friend ReadOnly Property VTypeInlet() As SPVTypeHead
        Get
            Return m_VTypeInlet
        End Get
    End Property

    Friend ReadOnly Property VTypeOutlet() As SPVTypeHead
        Get
            Return m_VTypeOutlet
        End Get
    End Property

    Friend ReadOnly Property ShellInletCone() As SPCone
        Get
            Return m_ShellInletCone
        End Get
    End Property

    Friend ReadOnly Property ShellOutletCone() As SPCone
        Get
            Return m_ShellOutletCone
        End Get
    End Property

    Friend ReadOnly Property colSupports() As List(Of SPSupport)
        Get
            Return m_colSupports
        End Get
    End Property

    Friend ReadOnly Property ExchBaffles() As SPBaffles
        Get
            Return m_ExchBaffles
        End Get
    End Property

    Friend ReadOnly Property ExchTubes() As SPTubes
        Get
            Return m_ExchTubes
        End Get
    End Property

    Friend ReadOnly Property ExchProcess() As SPProcessData
        Get
            Return m_ExchProcess
        End Get
    End Property

    Friend ReadOnly Property WeirPlate() As SPPlate
        Get
            Return m_WeirPlate
        End Get
    End Property

    Friend ReadOnly Property ExchGeneralData() As SPGeneralData
        Get
            Return m_ExchGeneralData
        End Get
    End Property

    ''' <summary>
    ''' Keys are the fixed names Component uses when it creates flanges, such as INLET_AT_COVER or
    ''' SHELL_AT_OUTLET. Lookups by name, however, search across all values.
    ''' </summary>
    Friend ReadOnly Property colFlanges() As Dictionary(Of String, SPFlange)
        Get
            Return m_colFlanges
        End Get
    End Property

    Friend ReadOnly Property colStatHeadNozzles() As List(Of SPNozzle)
        Get
            Return m_colStatHeadNozzles
        End Get
    End Property

    Friend ReadOnly Property colShellNozzles() As List(Of SPNozzle)
        Get
            Return m_colShellNozzles
        End Get
    End Property

    Friend ReadOnly Property colRearHeadNozzles() As List(Of SPNozzle)
        Get
            Return m_colRearHeadNozzles
        End Get
    End Property

    ''' <summary>
    ''' The unit system is stored as a Short. The setter converts the text with CShort, so
    ''' non-numeric text raises InvalidCastException, and the getter returns the number as text,
    ''' which is 1 until it is set.
    ''' </summary>
    Public Property ExchangerUnits() As String
        Get
            Return CStr(m_ExchangerUnits)
        End Get
        Set(Value As String)
            m_ExchangerUnits = CShort(Value)
        End Set
    End Property

    Public Property FloatingDishToShellClearance() As Single
        Get
            Return m_FloatingDishToShellClearance
        End Get
        Set(Value As Single)
            m_FloatingDishToShellClearance = Value
        End Set
    End Property

    Public Property TubeDistanceBetweenWelds() As Single
        Get
            Return m_TubeDistanceBetweenWelds
        End Get
        Set(Value As Single)
            m_TubeDistanceBetweenWelds = Value
        End Set
    End Property

    Public Property ShellDistanceBetweenWelds() As Single
        Get
            Return m_ShellDistanceBetweenWelds
        End Get
        Set(Value As Single)
            m_ShellDistanceBetweenWelds = Value
        End Set
    End Property

    Public Property NumberOfTubePasses() As Short
        Get
            Return m_NumberOfTubePasses
        End Get
        Set(Value As Short)
            m_NumberOfTubePasses = Value
        End Set
    End Property

    Public Property ExchangerType() As String
        Get
            Return m_ExchangerType
        End Get
        Set(value As String)
            ' A value containing an asterisk and longer than three characters keeps only its first
            ' three characters and skips all parsing below, so the exchanger and head flags stay
            ' as they were. Any other value is stored whole and then parsed from left to right,
            ' using a moving 1-based position.
            If value.Contains("*") And value.Length > 3 Then
                m_ExchangerType = value.Substring(0, 3)
            Else
                m_ExchangerType = value

                Dim iCharPos As Short
                'This is the last bit of code to execute after a change in the exchtype
                'The eVType values will have been set and the eh1type settings must
                'reflect the value of eVtype. Eventually this logic should be combined
                'into the spreadsheet to set the eh1type field which will be used

                'The first three characters of m_ExchTypeLong identify the front and rear
                'end head types and shell type. Set SpecialDraw.eh1type using these
                'three characters.
                iCharPos = 1
                ' A value shorter than three characters is stored but changes no flags.
                If Len(value) < 3 Then
                    'ExchangerType is an invalid length
                Else
                    ' The first character sets the front type, and V also makes the inlet cone
                    ' concentric. A letter outside the list leaves the previous front type in
                    ' place.
                    Select Case UCase(Mid(value, iCharPos, 1))
                        Case "A"
                            m_Exch.FrontType = "A"
                        Case "B"
                            m_Exch.FrontType = "B"
                        Case "C"
                            m_Exch.FrontType = "C"
                        Case "N"
                            m_Exch.FrontType = "N"
                        Case "V"
                            m_Exch.FrontType = "V"
                            m_VTypeInlet.ChannelCone.Concentric = True
                        Case "D"
                            m_Exch.FrontType = "D"
                    End Select

                    ' An optional digit after the front letter adjusts the front head, and only
                    ' when it is present are the later reads shifted one place right. Without a
                    ' digit, the inlet head is set dished. For example, in B2EM the 2 makes the
                    ' inlet head flat, and the shell letter is then read from position 3.
                    iCharPos = iCharPos + 1

                    'This relates to the front end head with nozzle at the same
                    'end as a U tubesheet. Set FlatHead to False to get the correct
                    'drawing
                    If Mid(value, iCharPos, 1) = "1" Then
                        Select Case m_Exch.FrontType
                            Case "B"
                                m_BTypeHead.FlatHead = False
                            Case "V"
                                m_VTypeInlet.ChannelCone.Concentric = True
                        End Select
                        iCharPos = iCharPos + 1
                    ElseIf Mid(value, iCharPos, 1) = "2" Then
                        Select Case m_Exch.FrontType
                            Case "B"
                                m_BTypeHead.FlatHead = True
                            Case "V"
                                m_VTypeInlet.ChannelCone.Concentric = False
                        End Select
                        iCharPos = iCharPos + 1
                    Else
                        m_BTypeHead.FlatHead = False
                    End If

                    ' The shell letter is at position 2, or at position 3 after a front digit. An
                    ' unlisted letter leaves the previous shell type unchanged.
                    Select Case Mid(value, iCharPos, 1).ToUpperInvariant()
                        Case "E"
                            m_Exch.ShellType = "E"
                        Case "F"
                            m_Exch.ShellType = "F"
                        Case "G"
                            m_Exch.ShellType = "G"
                        Case "H"
                            m_Exch.ShellType = "H"
                        Case "I"
                            m_Exch.ShellType = "I"
                        Case "J"
                            m_Exch.ShellType = "J"
                        Case "K"
                            m_Exch.ShellType = "K"
                        Case "X"
                            m_Exch.ShellType = "X"
                        Case "D"
                            m_Exch.ShellType = "D"
                        Case "M"
                            m_Exch.ShellType = "M"
                    End Select

                    iCharPos = iCharPos + 1

                    ' The rear letter sets RearType and whether the unit has a floating head, and
                    ' V also makes the outlet cone concentric. For an unlisted letter, a D or M
                    ' shell type is copied as the rear type; for example, NDX gives rear type D.
                    ' Otherwise the rear type and the floating flag stay as they were.
                    Select Case UCase(Mid(value, iCharPos, 1))
                        Case "L"
                            m_Exch.RearType = "L"
                            m_Exch.FloatingHead = False
                        Case "M"
                            m_Exch.RearType = "M"
                            m_Exch.FloatingHead = False
                        Case "N"
                            m_Exch.RearType = "N"
                            m_Exch.FloatingHead = False
                        Case "P"
                            m_Exch.RearType = "P"
                            m_Exch.FloatingHead = True
                        Case "U"
                            m_Exch.RearType = "U"
                            m_Exch.FloatingHead = True
                        Case "S"
                            m_Exch.RearType = "S"
                            m_Exch.FloatingHead = True
                        Case "T"
                            m_Exch.RearType = "T"
                            m_Exch.FloatingHead = True
                        Case "W"
                            m_Exch.RearType = "W"
                            m_Exch.FloatingHead = True
                        Case "V"
                            m_Exch.RearType = "V"
                            m_Exch.FloatingHead = False
                            m_VTypeOutlet.ChannelCone.Concentric = True
                        Case Else
                            If m_Exch.ShellType = "D" Or m_Exch.ShellType = "M" Then
                                m_Exch.RearType = m_Exch.ShellType
                                m_Exch.FloatingHead = False
                            End If
                    End Select

                    ' Any character after the rear letter is read as the rear digit. For AEL
                    ' nothing follows, so the outlet head is set dished. For B2EM1 the 1 at
                    ' position 5 keeps it dished, and a 2 there would make it flat. A V rear uses
                    ' the digit for cone concentricity instead, and other characters change
                    ' nothing.
                    If Len(value) > iCharPos Then
                        iCharPos = iCharPos + 1
                        'This relates to the rear end head with nozzle at the same
                        'end as a U tubesheet. Set FlatHead to False to get the correct
                        'drawing
                        If Mid(value, iCharPos, 1) = "1" Then
                            Select Case m_Exch.RearType
                                Case "M", "S", "T", "U", "W"
                                    m_MTypeHead.FlatHead = False
                                Case "V"
                                    m_VTypeOutlet.ChannelCone.Concentric = True
                            End Select
                        ElseIf Mid(value, iCharPos, 1) = "2" Then
                            Select Case m_Exch.RearType
                                Case "M", "S", "T", "U", "W"
                                    m_MTypeHead.FlatHead = True
                                Case "V"
                                    m_VTypeOutlet.ChannelCone.Concentric = False
                            End Select
                        End If
                    Else
                        m_MTypeHead.FlatHead = False
                    End If
                End If
            End If
        End Set
    End Property

    Friend ReadOnly Property Exchanger() As SPExchanger
        Get
            Return m_Exch
        End Get
    End Property

    Friend ReadOnly Property ExchWeights() As SPWeights
        Get
            Return m_ExchangerWeights
        End Get
    End Property

    ''' <summary>
    ''' Passes through to the exchanger object's flag, which Class_Initialize sets to False.
    ''' </summary>
    Public Property CounterCurrentFlow() As Boolean
        Get
            Return m_Exch.CounterCurrentFlow
        End Get
        Set(Value As Boolean)
            m_Exch.CounterCurrentFlow = Value
        End Set
    End Property

    ''' <summary>
    ''' Codes 0 to 27 each select one field of the dimensions object. Values are stored multiplied
    ''' by 1000 and divided back on read: setting 0.5 under code 3 stores 500 in D3, which reads
    ''' back as 0.5. Any other code reads 0 and writes nothing.
    ''' </summary>
    Public Property ExchangerDimensions(iCode As Short) As Single
        Get
            If iCode = 0 Then
                ExchangerDimensions = m_ExchDim.D0 / 1000
            ElseIf iCode = 1 Then
                ExchangerDimensions = m_ExchDim.D1 / 1000
            ElseIf iCode = 2 Then
                ExchangerDimensions = m_ExchDim.D2 / 1000
            ElseIf iCode = 3 Then
                ExchangerDimensions = m_ExchDim.D3 / 1000
            ElseIf iCode = 4 Then
                ExchangerDimensions = m_ExchDim.D4 / 1000
            ElseIf iCode = 5 Then
                ExchangerDimensions = m_ExchDim.D5 / 1000
            ElseIf iCode = 6 Then
                ExchangerDimensions = m_ExchDim.D6 / 1000
            ElseIf iCode = 7 Then
                ExchangerDimensions = m_ExchDim.D7 / 1000
            ElseIf iCode = 8 Then
                ExchangerDimensions = m_ExchDim.S1 / 1000
            ElseIf iCode = 9 Then
                ExchangerDimensions = m_ExchDim.S2 / 1000
            ElseIf iCode = 10 Then
                ExchangerDimensions = m_ExchDim.FF4 / 1000
            ElseIf iCode = 11 Then
                ExchangerDimensions = m_ExchDim.FF4A / 1000
            ElseIf iCode = 12 Then
                ExchangerDimensions = m_ExchDim.FF5 / 1000
            ElseIf iCode = 13 Then
                ExchangerDimensions = m_ExchDim.FF6 / 1000
            ElseIf iCode = 14 Then
                ExchangerDimensions = m_ExchDim.D1Tube / 1000
            ElseIf iCode = 15 Then
                ExchangerDimensions = m_ExchDim.S1Tube / 1000
            ElseIf iCode = 16 Then
                ExchangerDimensions = m_ExchDim.D3Tube / 1000
            ElseIf iCode = 17 Then
                ExchangerDimensions = m_ExchDim.D4Tube / 1000
            ElseIf iCode = 18 Then
                ExchangerDimensions = m_ExchDim.D5Tube / 1000
            ElseIf iCode = 19 Then
                ExchangerDimensions = m_ExchDim.D6Tube / 1000
            ElseIf iCode = 20 Then
                ExchangerDimensions = m_ExchDim.InletEndLength / 1000
            ElseIf iCode = 21 Then
                ExchangerDimensions = m_ExchDim.OutletEndLength / 1000
            ElseIf iCode = 22 Then
                ExchangerDimensions = m_ExchDim.InletEndSpace / 1000
            ElseIf iCode = 23 Then
                ExchangerDimensions = m_ExchDim.OutletEndSpace / 1000
            ElseIf iCode = 24 Then
                ExchangerDimensions = m_ExchDim.GivenInletEndLength / 1000
            ElseIf iCode = 25 Then
                ExchangerDimensions = m_ExchDim.GivenOutletEndLength / 1000
            ElseIf iCode = 26 Then
                ExchangerDimensions = m_ExchDim.GivenInletEndSpace / 1000
            ElseIf iCode = 27 Then
                ExchangerDimensions = m_ExchDim.GivenOutletEndSpace / 1000
            End If
        End Get
        Set(Value As Single)
            ' Each branch mirrors the getter's order of codes. A new code has to be added to both
            ' chains, using the same factor of 1000.
            If iCode = 0 Then
                m_ExchDim.D0 = Value * 1000
            ElseIf iCode = 1 Then
                m_ExchDim.D1 = Value * 1000
            ElseIf iCode = 2 Then
                m_ExchDim.D2 = Value * 1000
            ElseIf iCode = 3 Then
                m_ExchDim.D3 = Value * 1000
            ElseIf iCode = 4 Then
                m_ExchDim.D4 = Value * 1000
            ElseIf iCode = 5 Then
                m_ExchDim.D5 = Value * 1000
            ElseIf iCode = 6 Then
                m_ExchDim.D6 = Value * 1000
            ElseIf iCode = 7 Then
                m_ExchDim.D7 = Value * 1000
            ElseIf iCode = 8 Then
                m_ExchDim.S1 = Value * 1000
            ElseIf iCode = 9 Then
                m_ExchDim.S2 = Value * 1000
            ElseIf iCode = 10 Then
                m_ExchDim.FF4 = Value * 1000
            ElseIf iCode = 11 Then
                m_ExchDim.FF4A = Value * 1000
            ElseIf iCode = 12 Then
                m_ExchDim.FF5 = Value * 1000
            ElseIf iCode = 13 Then
                m_ExchDim.FF6 = Value * 1000
            ElseIf iCode = 14 Then
                m_ExchDim.D1Tube = Value * 1000
            ElseIf iCode = 15 Then
                m_ExchDim.S1Tube = Value * 1000
            ElseIf iCode = 16 Then
                m_ExchDim.D3Tube = Value * 1000
            ElseIf iCode = 17 Then
                m_ExchDim.D4Tube = Value * 1000
            ElseIf iCode = 18 Then
                m_ExchDim.D5Tube = Value * 1000
            ElseIf iCode = 19 Then
                m_ExchDim.D6Tube = Value * 1000
            ElseIf iCode = 20 Then
                m_ExchDim.InletEndLength = Value * 1000
            ElseIf iCode = 21 Then
                m_ExchDim.OutletEndLength = Value * 1000
            ElseIf iCode = 22 Then
                m_ExchDim.InletEndSpace = Value * 1000
            ElseIf iCode = 23 Then
                m_ExchDim.OutletEndSpace = Value * 1000
            ElseIf iCode = 24 Then
                m_ExchDim.GivenInletEndLength = Value * 1000
            ElseIf iCode = 25 Then
                m_ExchDim.GivenOutletEndLength = Value * 1000
            ElseIf iCode = 26 Then
                m_ExchDim.GivenInletEndSpace = Value * 1000
            ElseIf iCode = 27 Then
                m_ExchDim.GivenOutletEndSpace = Value * 1000
            End If
        End Set
    End Property

    Friend ReadOnly Property ExchDim() As SPExchDimensions
        Get
            Return m_ExchDim
        End Get
    End Property

    Friend ReadOnly Property colTierods() As List(Of SPTieRod)
        Get
            Return m_colTierods
        End Get
    End Property

    Friend ReadOnly Property colSealingStrips() As List(Of SPSealingStrip)
        Get
            Return m_colSealingStrips
        End Get
    End Property

    Friend ReadOnly Property colBundleRunners() As List(Of SPBundleRunner)
        Get
            Return m_colBundleRunners
        End Get
    End Property

    Friend ReadOnly Property colTubeLines() As List(Of SPTubeLine)
        Get
            Return m_colTubeLines
        End Get
    End Property

    Friend ReadOnly Property colPassRegions() As List(Of SPPassRegion)
        Get
            Return m_colPassRegions
        End Get
    End Property

    ''' <summary>
    ''' Writable list; assigning a new list replaces the one ComponentType indexes into for baffles.
    ''' </summary>
    Friend Property colBaffleSupportPlates() As List(Of SPBaffleSupportPlate)
        Get
            Return m_colBaffleSupportPlates
        End Get
        Set(value As List(Of SPBaffleSupportPlate))
            m_colBaffleSupportPlates = value
        End Set
    End Property

    Friend ReadOnly Property colVibrationTubes() As Dictionary(Of String, SPTubeVibration)
        Get
            Return m_colVibrationTubes
        End Get
    End Property
    Friend ReadOnly Property colPluggedTubes() As Dictionary(Of String, SPTubePlugged)
        Get
            Return m_colPluggedTubes
        End Get
    End Property

    ''' <summary>
    ''' Returns one drawable item for a tube-layout category, by zero-based index into the matching
    ''' list. Single-object categories such as bundle limits and the shroud ignore the index. An
    ''' index past the end raises ArgumentOutOfRangeException, and a category not listed returns
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property ComponentType(sComponentType As TubeLayoutCategory, iComponentIndex As Short) As _ISPDrawSpecial
        Get
            Select Case sComponentType
                Case TubeLayoutCategory.tlBundleLimits
                    Return m_ExchTubes
                Case TubeLayoutCategory.tlPassRegions
                    Return m_colPassRegions(iComponentIndex)
                ' Nozzles are taken only from the shell nozzle list, and impingement plates use
                ' the same index into that list.
                Case TubeLayoutCategory.tlNozzles
                    Return m_colShellNozzles(iComponentIndex)
                Case TubeLayoutCategory.tlBaffles
                    Return m_colBaffleSupportPlates(iComponentIndex)
                Case TubeLayoutCategory.tlTierods
                    Return m_colTierods(iComponentIndex)
                Case TubeLayoutCategory.tlTubeLines
                    Return m_colTubeLines(iComponentIndex)
                Case TubeLayoutCategory.tlImpingementPlate
                    Return m_colShellNozzles(iComponentIndex).ImpingementPlate
                Case TubeLayoutCategory.tlSealingStrips
                    Return m_colSealingStrips(iComponentIndex)
                Case TubeLayoutCategory.tlBundleRunners
                    Return m_colBundleRunners(iComponentIndex)
                Case TubeLayoutCategory.tlLongitudinalBaffle
                    Return m_colLongitudinalBaffles(iComponentIndex)
                Case TubeLayoutCategory.tlPPLaneSealingStrips
                    Return m_colPPLaneSealingStrips(iComponentIndex)
                Case TubeLayoutCategory.tlShroud
                    Return m_Shroud
                ' Rod lines always come from the first shell nozzle, so this category needs at
                ' least one shell nozzle; the index selects the rod line.
                Case TubeLayoutCategory.tlImpingementRodLines
                    Return m_colShellNozzles(0).ImpingementRodLines(iComponentIndex)
                Case TubeLayoutCategory.tlPluggedTubes
                    ' Plugged and vibration tubes are kept in string-keyed dictionaries, so the
                    ' index counts through each dictionary's enumeration order rather than by key.
                    Return m_colPluggedTubes.ElementAt(Convert.ToInt32(iComponentIndex)).Value
                Case TubeLayoutCategory.tlVibrationTubes
                    Return m_colVibrationTubes.ElementAt(Convert.ToInt32(iComponentIndex)).Value
            End Select
        End Get
    End Property

    Friend ReadOnly Property colLongitudinalBaffles() As List(Of SPLongitudinalBaffle)
        Get
            Return m_colLongitudinalBaffles
        End Get
    End Property

    Friend ReadOnly Property colPPLaneSealingStrips() As List(Of SPSealingStrip)
        Get
            Return m_colPPLaneSealingStrips
        End Get
    End Property

    Friend ReadOnly Property KettleCylinder() As SPCylinder
        Get
            Return m_Kettle
        End Get
    End Property

    ''' <summary>
    ''' Reading returns the weights object's own totals, while writing stores into its Supplied
    ''' counterparts, so a value written here is not what the getter reads back. Assembly entries
    ''' read 0 and ignore writes, yet every write, including those, sets WeightsSupplied on the
    ''' weights object.
    ''' </summary>
    Public Property ExchangerWeightsAndVolumes(Index As eWeightsAndVolumes) As Single
        Get
            Select Case Index
                Case eWeightsAndVolumes.wvShellsideInternalVolume
                    Return m_ExchangerWeights.ShellsideVolume
                Case eWeightsAndVolumes.wvChannelsideInternalVolume
                    Return m_ExchangerWeights.TubesideVolume
                Case eWeightsAndVolumes.wvUnitEmptyWeight
                    Return m_ExchangerWeights.DryWeight
                Case eWeightsAndVolumes.wvUnitFloodedWeight
                    Return m_ExchangerWeights.WetWeight
                Case eWeightsAndVolumes.wvBundleWeight
                    Return m_ExchangerWeights.BundleWeight
                Case eWeightsAndVolumes.wvInletChannelAssemblyWeight
                    Return 0
                Case eWeightsAndVolumes.wvShellAssemblyWeight
                    Return 0
                Case eWeightsAndVolumes.wvShellCoverAssemblyWeight
                    Return 0
                Case eWeightsAndVolumes.wvFloatingHeadAssemblyWeight
                    Return 0
                Case eWeightsAndVolumes.wvOutletChannelAssemblyWeight
                    Return 0
            End Select
        End Get
        Set(Value As Single)
            Select Case Index
                Case eWeightsAndVolumes.wvShellsideInternalVolume
                    m_ExchangerWeights.SuppliedShellsideVolume = Value
                Case eWeightsAndVolumes.wvChannelsideInternalVolume
                    m_ExchangerWeights.SuppliedTubesideVolume = Value
                Case eWeightsAndVolumes.wvUnitEmptyWeight
                    m_ExchangerWeights.SuppliedDryWeight = Value
                Case eWeightsAndVolumes.wvUnitFloodedWeight
                    m_ExchangerWeights.SuppliedWetWeight = Value
                Case eWeightsAndVolumes.wvBundleWeight
                    m_ExchangerWeights.SuppliedBundleWeight = Value
                Case eWeightsAndVolumes.wvInletChannelAssemblyWeight
                Case eWeightsAndVolumes.wvShellAssemblyWeight
                Case eWeightsAndVolumes.wvShellCoverAssemblyWeight
                Case eWeightsAndVolumes.wvFloatingHeadAssemblyWeight
                Case eWeightsAndVolumes.wvOutletChannelAssemblyWeight
            End Select
            m_ExchangerWeights.WeightsSupplied = True
        End Set
    End Property

    Friend ReadOnly Property Thermosyphon() As SPThermosyphon
        Get
            Return m_Thermosyphon
        End Get
    End Property

    Friend ReadOnly Property Shroud() As SPShroud
        Get
            Return m_Shroud
        End Get
    End Property

    Public Property FrontHeadAtTop() As Boolean
        Get
            Return m_Exch.FrontHeadAtTop
        End Get
        Set(Value As Boolean)
            m_Exch.FrontHeadAtTop = Value
        End Set
    End Property

    Friend ReadOnly Property colExpansionJoints() As List(Of Object)
        Get
            Return m_colExpansionJoints
        End Get
    End Property

    ''' <summary>
    ''' Held as an untyped Object and passed through unchanged.
    ''' </summary>
    Public Property TubesPerPassRegion() As Object
        Get
            Return m_TubesPerPassRegion
        End Get
        Set(Value As Object)
            m_TubesPerPassRegion = Value
        End Set
    End Property

    Public ReadOnly Property TLGeometryData As TLGeoTableData
        Get
            Return m_TLGeometryData
        End Get
    End Property

    ''' <summary>
    ''' Shared exchanger record holding front, shell and rear types and the flow and orientation
    ''' flags. ExchangerType, CounterCurrentFlow and FrontHeadAtTop all write into it.
    ''' </summary>
    Private m_Exch As SPExchanger
    Private m_InletTubeSheet As SPPlate
    Private m_InletCoverPlate As SPPlate
    Private m_OutletCoverPlate As SPPlate
    Private m_OutletTubeSheet As SPPlate
    Private m_WeirPlate As SPPlate
    ''' <summary>
    ''' Rear head object; its FlatHead flag is written both by Component lookups and by the rear
    ''' digit of ExchangerType.
    ''' </summary>
    Private m_MTypeHead As SPDishedHead
    ''' <summary>
    ''' Inlet head counterpart, flagged by Component lookups and by the front digit of
    ''' ExchangerType. It is created with DishAtRearHeadEnd set to False.
    ''' </summary>
    Private m_BTypeHead As SPDishedHead
    Private m_FloatingDish As SPDishedHead
    ''' <summary>
    ''' Cylinder that rear-end flanges and tube-rear nozzles attach to when they are created.
    ''' </summary>
    Private m_RearHead As SPCylinder
    ''' <summary>
    ''' Cylinder that inlet-end flanges and tube-stationary nozzles attach to when they are created.
    ''' </summary>
    Private m_StatHead As SPCylinder
    Private m_Shell As SPCylinder
    Private m_ShellCover As SPCylinder
    Private m_ShellInletCylinder As SPCylinder
    Private m_ShellOutletCylinder As SPCylinder
    Private m_ShellInletCone As SPCone
    Private m_ShellOutletCone As SPCone
    ''' <summary>
    ''' Each V-type head owns a small cylinder, a large cylinder, a cone and a nozzle flange, all
    ''' built in Class_Initialize.
    ''' </summary>
    Private m_VTypeInlet As SPVTypeHead
    Private m_VTypeOutlet As SPVTypeHead
    ''' <summary>
    ''' Flanges created on demand by Component and stored under fixed keys.
    ''' </summary>
    Private ReadOnly m_colFlanges As New Dictionary(Of String, SPFlange)
    ''' <summary>
    ''' One nozzle list per position: tube stationary, shell and tube rear. Component appends to all
    ''' three, and ComponentType reads only the shell list.
    ''' </summary>
    Private ReadOnly m_colStatHeadNozzles As New List(Of SPNozzle)
    Private ReadOnly m_colShellNozzles As New List(Of SPNozzle)
    Private ReadOnly m_colRearHeadNozzles As New List(Of SPNozzle)
    ''' <summary>
    ''' Saddle supports and vertical supports share this list.
    ''' </summary>
    Private ReadOnly m_colSupports As New List(Of SPSupport)
    ''' <summary>
    ''' Typed as Object, so items are cast to the component interface when they are searched.
    ''' </summary>
    Private ReadOnly m_colExpansionJoints As New List(Of Object)
    Private ReadOnly m_colTierods As New List(Of SPTieRod)
    Private ReadOnly m_colSealingStrips As New List(Of SPSealingStrip)
    Private ReadOnly m_colBundleRunners As New List(Of SPBundleRunner)
    Private ReadOnly m_colTubeLines As New List(Of SPTubeLine)
    Private ReadOnly m_colPassRegions As New List(Of SPPassRegion)
    Private m_colBaffleSupportPlates As New List(Of SPBaffleSupportPlate)
    Private ReadOnly m_colLongitudinalBaffles As New List(Of SPLongitudinalBaffle)
    Private ReadOnly m_colPPLaneSealingStrips As New List(Of SPSealingStrip)
    Private m_ExchBaffles As SPBaffles
    Private m_ExchTubes As SPTubes
    Private m_ExchProcess As SPProcessData
    Private m_ExchGeneralData As SPGeneralData
    Private m_ExchangerWeights As SPWeights
    ''' <summary>
    ''' Unit system code, 1 after construction, exposed as text by ExchangerUnits.
    ''' </summary>
    Private m_ExchangerUnits As Short
    Private m_FloatingDishToShellClearance As Single
    Private m_TubeDistanceBetweenWelds As Single
    Private m_ShellDistanceBetweenWelds As Single
    Private m_NumberOfTubePasses As Short
    Private m_ExchangerType As String

    ''' <summary>
    ''' Holds dimensions at 1000 times the values exchanged through ExchangerDimensions.
    ''' </summary>
    Private m_ExchDim As SPExchDimensions
    Private m_Kettle As SPCylinder
    Private m_Thermosyphon As SPThermosyphon
    Private m_Shroud As SPShroud
    Private m_WeightsSupplied As Boolean
    Private m_TubesPerPassRegion As Object
    Private m_TLGeometryData As TLGeoTableData
    Private ReadOnly m_colVibrationTubes As New Dictionary(Of String, SPTubeVibration)
    Private ReadOnly m_colPluggedTubes As New Dictionary(Of String, SPTubePlugged)

    ''' <summary>
    ''' Builds every fixed part, so that Component and the typed accessors find them in place. The
    ''' V-type heads get their sub-parts here because Component reads those sub-parts directly
    ''' without checks.
    ''' </summary>
    Private Sub Class_Initialize()
        m_Exch = New SPExchanger
        m_Exch.CounterCurrentFlow = False

        m_StatHead = New SPCylinder
        m_Shell = New SPCylinder
        m_Kettle = New SPCylinder

        m_RearHead = New SPCylinder
        m_ShellCover = New SPCylinder

        m_BTypeHead = New SPDishedHead
        ' The inlet head starts with its dish not at the rear end; the outlet head keeps the
        ' SPDishedHead default.
        m_BTypeHead.DishAtRearHeadEnd = False
        m_MTypeHead = New SPDishedHead

        m_InletCoverPlate = New SPPlate
        m_OutletCoverPlate = New SPPlate

        m_InletTubeSheet = New SPPlate
        m_OutletTubeSheet = New SPPlate

        m_ShellInletCone = New SPCone
        m_ShellOutletCone = New SPCone

        m_ShellInletCylinder = New SPCylinder
        m_ShellOutletCylinder = New SPCylinder

        m_VTypeInlet = New SPVTypeHead
        m_VTypeOutlet = New SPVTypeHead

        m_FloatingDish = New SPDishedHead

        m_VTypeInlet.NozzleFlange = New SPFlange
        m_VTypeOutlet.NozzleFlange = New SPFlange

        m_VTypeInlet.SmallCylinder = New SPCylinder
        m_VTypeInlet.LargeCylinder = New SPCylinder
        m_VTypeInlet.ChannelCone = New SPCone

        m_VTypeOutlet.SmallCylinder = New SPCylinder
        m_VTypeOutlet.LargeCylinder = New SPCylinder
        m_VTypeOutlet.ChannelCone = New SPCone

        m_ExchBaffles = New SPBaffles
        m_ExchTubes = New SPTubes
        ' The baffles object and the dataset then refer to one tubes object, so tube data set
        ' through either one is seen by both.
        m_ExchBaffles.Tubes = m_ExchTubes

        m_ExchProcess = New SPProcessData

        m_WeirPlate = New SPPlate
        m_ExchGeneralData = New SPGeneralData

        m_ExchangerWeights = New SPWeights

        m_ExchDim = New SPExchDimensions
        m_Thermosyphon = New SPThermosyphon
        m_Shroud = New SPShroud
        m_TLGeometryData = New TLGeoTableData

        m_TubeDistanceBetweenWelds = 0
        m_ShellDistanceBetweenWelds = 0
        ' Default unit system code, returned as text by ExchangerUnits until it is changed.
        m_ExchangerUnits = 1
        m_WeightsSupplied = False
    End Sub

    ''' <summary>
    ''' Public parameterless constructor, which COM creation requires; it runs the same setup.
    ''' </summary>
    Public Sub New
        Class_Initialize()
    End Sub

    ''' <summary>
    ''' Empties the vibration-tube dictionary; all other collections keep their contents.
    ''' </summary>
    Private Sub Class_Terminate()
        m_colVibrationTubes.Clear()
    End Sub
End Class
