' Stand-in for the Solid Edge host's install data (SolidEdgeInstallData.SEInstallData), which is
' installed with the host and can't be had here. It answers for this machine: the installed host
' is the stand-in Application, and its UI language is the user's UI culture.

Namespace SolidEdgeInstallData_VALRETIA

    <ProgId("SolidEdge.InstallData")>
    Public Class SEInstallData

        ''' <summary>The major version of the host, e.g. 219 for "219.00.00.000".</summary>
        Public Function GetMajorVersion() As Integer
            Return CInt(New SolidEdgeFramework_VALRETIA.Application().Version.Split("."c)(0))
        End Function

        ''' <summary>The Windows LCID of the UI language, e.g. 1031 for de-DE.</summary>
        Public Function GetLanguageID() As Integer
            Return CultureInfo.CurrentUICulture.LCID
        End Function

    End Class

End Namespace
