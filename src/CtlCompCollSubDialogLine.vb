Imports com.sap.bi.et.wad.WADServices

''' <summary>
''' A composite or collection shown as one line: WADctlParameterLine in its sub-dialog mode, the
''' value read-only and the button opening WADdlgParameterPopup on the parameter.
''' </summary>
Friend Class CtlCompCollSubDialogLine
    Inherits WADctlParameterLine

    Friend Sub New(ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, Optional ByVal iFirstColWidth As Integer = -1)
        MyBase.New(iParam, iX, iY, iWidth, iHeight, True, iFirstColWidth, 0)
    End Sub
End Class
