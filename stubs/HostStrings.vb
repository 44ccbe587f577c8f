' Stand-in for the host program's localisation strings and unit-label helper, which the host
' ships with its resources. Plain sentences written from what each message box tells.

Namespace BelneLia.EDR.Localization

    ''' <summary>The host's strings for this library.</summary>
    Public Class LorreVio

        Public Shared ReadOnly Property txt_AddTubeRowInRegionMessage As String
            Get
                Return "The new tube row is not at the edge of its pass region. Add it inside the pass region anyway?"
            End Get
        End Property

        Public Shared ReadOnly Property txt_PluggedTubesMaximumMessage As String
            Get
                Return "No more tubes can be marked: the maximum number of marked tubes has been reached."
            End Get
        End Property

    End Class

End Namespace

''' <summary>Replaces special codes in unit labels with the characters they stand for.</summary>
Public Class SpecialCharacterHelper

    ''' <summary>No unit label of this library holds a special code, so the text comes back as given.</summary>
    Public Shared Function ReplaceUnitSpecialCode(text As String, reverse As Boolean) As String
        Return text
    End Function

End Class
