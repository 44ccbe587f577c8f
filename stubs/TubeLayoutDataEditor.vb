' Stand-in for the categories of the host's tube-layout data editor, which the host passes to
' STDrawings.AddPart and DeletePart.

Namespace ATVTLEditor.TubeLayoutDataEditor

    Public Enum eCategories
        Tierods
        Bundlerunners
        LongitudinalBaffles
        SealingStripsPeripheral
        PPLaneSealingStrips
        ImpingementPlates
    End Enum

End Namespace
