' Stand-in for the Solid Edge host's install data (SolidEdgeInstallData.SEInstallData), which is
' installed with the host and can't be had here. It answers for this machine: no host is
' installed, so the major version is 0, and the host's UI language is the user's UI culture.
Imports System.Globalization
Imports System.Runtime.InteropServices

Namespace SolidEdgeInstallData_VALRETIA

    <ProgId("SolidEdge.InstallData")>
    Public Class SEInstallData

        Public Function GetMajorVersion() As Integer
            Return 0
        End Function

        ''' <summary>The Windows LCID of the UI language, e.g. 1031 for de-DE.</summary>
        Public Function GetLanguageID() As Integer
            Return CultureInfo.CurrentUICulture.LCID
        End Function

    End Class

End Namespace
