Imports ATVTubeLayoutDataEditor

''' <summary>
''' Interface of the STHX data to use in drawings
''' </summary>
''' <remarks>This interface should be implemented by classes that define
''' data to build a shell and tube heat exchanger
''' </remarks>
Public Interface _ISPData
    ''' <summary>
    ''' Set True to draw the vertical section of one of the expansion bellows shown in drawings of U-tube bundles. 
    ''' </summary>
    ''' <remarks>In drawings of U-tube heat exchangers, a twin bellows 
    ''' expansion compensation system is sketched. Given that the dimension and number of convolutions of 
    ''' the bellows have no influence on the calculation, a small generic expansion bellow is drawn 
    ''' as support to suggest the use of the expansion support.
    ''' The bellows is drawn only when the heat exchanger has an U-type tube layout and the number of 
    ''' U-tubes is equal or greater than one tenth of the total number of tubes.
    ''' There is a further condition to be satisfied to draw the expansion bellow. 
    ''' When the Type of the exchanger is a Kettle or a Custom kettle (AET), then the bellows is 
    ''' drawn when the tube pitch is square and the Use TEMA Dimensions attribute is checked.
    ''' If the shell type is not Kettle or Custom kettle (AET), then the rule is based on the 
    ''' bundle diameter. The bellows is drawn when the bundle diameter is smaller than 40”.
    ''' </remarks>
    Property ExpansionBellows As Boolean
    ''' <summary>
    ''' Item dimension on screen useful to adjust the size of the drawings.
    ''' </summary>
    ''' <remarks>It is measured on the shell and tube bundle drawings that pops up when the tubes 
    ''' are not visible. 
    ''' This drawing is shown when the total number of tubes is less than the limit 
    ''' specified in the preferences of visible tube limit.
    ''' It represents the total length (all passes) of one visible tube.
    ''' </remarks>
    Property VisibleLength As Single
    ''' <summary>
    ''' The property groups are read-only, so a caller cannot assign a different group object. Only
    ''' the implementer decides which instance each property returns.
    ''' </summary>
    ReadOnly Property SaddleSupportProperties As SaddleSupportProperties
    ReadOnly Property TubeProperties As TubeProperties
    ReadOnly Property ProcessProperties As ProcessProperties
    ReadOnly Property GeneralDataProperties As GeneralDataProperties
    ReadOnly Property FlangeProperties As FlangeProperties
    ReadOnly Property NozzleProperties As NozzleProperties
    ReadOnly Property NozzlePadProperties As NozzlePadProperties
    ''' <summary>
    ''' Heat exchanger weight useful to adjust the weight and volume box.
    ''' </summary>
    Property Weight As Single
    ''' <summary>
    ''' The current internal volume of the tubeside or of the shellside. 
    ''' </summary>
    Property InternalVolume As Single
    ''' <summary>
    ''' These groups follow the same read-only rule as the ones above. The implementer owns the
    ''' instances returned.
    ''' </summary>
    ReadOnly Property ThermosyphonProperties As ThermosyphonProperties
    ReadOnly Property ExpansionJointProperties As ExpansionJointProperties
    ReadOnly Property BeltProperties As BeltProperties
    ReadOnly Property NozzleDomeProperties As NozzleDomeProperties
    Property Angle As Single
    Property BellowsDiameter As Single
    Property BellowsThickness As Single
    Property ChannelsideHubLength As Single
    Property ChannelsideSpigotDepth As Single
    Property Clearance As Single
    Property CrownRadius As Single
    Property Density As Single
    Property Diameter As Single
    Property FlatHeadSetInDistance As Single
    Property FlatHeadWidth As Single
    Property Height As Single
    Property KnuckleRadius As Single
    Property LargeDiameter As Single
    Property Length As Single
    Property Location As Single
    Property NetThickness As Single
    Property ShellsideHubLength As Single
    Property ShellsideSpigotDepth As Single
    Property Standout As Single
    Property Thickness As Single
    Property UnsupportedLength As Single
    Property Width As Single
    Property DishedHeadType As Short
    Property FlatHeadType As Short
    Property ShellsideJointType As Short
    Property WeldedTo As Short
    Property ChannelsideWeldedJointType As String
    Property ComponentName As String
    Property ExchangerOrientation As String
    Property ShellsideWeldedJointType As String
    Property Concentric As Boolean
    Property FlatHead As Boolean
    Property ReinforcingPad As Boolean
    ReadOnly Property BaffleProperties As BaffleProperties
    Property Item(PropertyIdentification As String) As Object

End Interface
