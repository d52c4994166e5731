' Stand-in for the host program (the designer): its backend services
' (namespace com.sap.bi.et.wad.WADBackend). The designer would open its online help; the
' stand-in writes the topic and kind it was asked for to the log (standard error).

Namespace com.sap.bi.et.wad.WADBackend

    Public Class WADBackendServices

        Public Enum EnumHelpServiceType
            ''' <summary>Help on a parameter; the topic is the parameter name.</summary>
            docuParameter
            ''' <summary>Help on a web item (component); the topic is its type.</summary>
            docuComponent
        End Enum

        Public Shared Sub LaunchBIDocu(ByVal iTopic As String, ByVal iKind As EnumHelpServiceType)
            com.sap.bi.et.common.appl.Log.Push("Help requested: " & iKind.ToString() & " " & iTopic)
        End Sub

    End Class

End Namespace
