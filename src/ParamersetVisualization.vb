' Carries event data naming a parameter control, the control that raised a change and its
' parameter instance, plus layout settings for a parameter set view.
Imports com.sap.bi.et.wad.WADServices

Public Class IPUCUpdateChangeEventArgs

    Friend IPUC As IWADParameterUC
    Friend RaiserControl As Control
    Friend TagPInstance As WADcParameterInstance

    Friend Sub New(ByVal iIPUC As IWADParameterUC, ByVal iRaisercontrol As Control, ByVal iTagPInstance As WADcParameterInstance)
        IPUC = iIPUC
        RaiserControl = iRaisercontrol
        TagPInstance = iTagPInstance
    End Sub

End Class

Public Class ParamersetVisualization
    Public GroupsOn As Boolean = True
    Public CollectionIndent As Integer = 10
    Public CompositeColumnLimit As Integer = 3
End Class
