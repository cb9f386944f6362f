Imports SolidEdgeFramework_VALRETIA
Imports VALRETIA.SETool.Tool11.ToolBase
Imports VALRETIA
Imports System.Reflection
Imports VALRETIA.SolidEdge.Framework
Imports System.Runtime.InteropServices
Imports VALRETIA.Framework.Compatibility.Access
Imports System.Windows.Forms

Module ToolBase

#Region "Constants"
    ''' <summary>
    ''' Must match MY_SE_VERSION_STR, which supplies the same number to the constant registry path
    ''' below.
    ''' </summary>
    Public Const MY_SE_VERSION As Integer = 219
    Public Const MY_SE_VERSION_STR As String = "219"
    Public Const MY_TOOL_INDEX As Integer = 11
    Public Const MY_SHORT_NAME As String = "SymCol"
    Public Const MY_NAME As String = "Surface Texture Summary"
    Public Const MY_DESC As String = "Generates a summary of surface texture symbols on the drawing"
    Public Const MY_TOOL_UID As String = "{14B64356-B85F-475F-AE9E-7BE8FDFF6E1B}"

    Friend Const GLOBAL_PREF_CLASS_CAT As String = "VALRETIAToolGlobalPreferences"
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"
    Public Const MY_TOOL_NEEDS_GLOBAL_PREFS As Boolean = False
    ''' <summary>
    ''' The number of definitions built in ToolCommands.InitCommandList; must match the CommandId
    ''' values.
    ''' </summary>
    Public Const MY_TOOL_COMMAND_COUNT As Integer = 1

    Private Const PRIVATE_REG_SUB_PATH As String = "Software\VALRETIA\SE Tools\Version " & MY_SE_VERSION_STR & "\Tools"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"

    ''' <summary>
    ''' Default dialog position, used when a stored position is (0, 0), off-screen or outside the
    ''' host window. FORM_DEF_X also serves as the 10-pixel margin in GetFormAppPosition.
    ''' </summary>
    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120

#End Region

#Region "Declarations"

    ''' <summary>
    ''' Values are indexes into ToolCommands.CommandDefinitions and the IDs passed to
    ''' ToolCommands.StartCommand.
    ''' </summary>
    Public Enum CommandId
        CmdGenList = 0
    End Enum

    ''' <summary>
    ''' Field order and Integer size must match the Win32 RECT that GetWindowRect fills; do not
    ''' reorder or add fields.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

#End Region

#Region "Form Location"

    ''' <summary>
    ''' Difference between the position requested while docked and the position the form reports
    ''' after placement; GetCurrentLocation adds it back so a stored position round-trips.
    ''' </summary>
    Private TopDelta As Integer
    Private LeftDelta As Integer
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> Private Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Function GetWindowRect(ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    End Function

    ''' <summary>
    ''' Places ThisForm as a top-level window (FrmFloating) or as a child of the host window. Change
    ''' is True when switching mode at run time, so the form's current position is taken first.
    ''' FrmLeft/FrmTop are in and out: on return they hold the position to store.
    ''' </summary>
    Public Sub SetFormMode(ByRef ThisForm As Form, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Change As Boolean, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating Then
            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If
            ' A null parent handle makes the form a top-level window again.
            SetParent(ThisForm.Handle, Nothing)
            GetFormScreenPosition(FrmLeft, FrmTop)
            ' Nothing compares equal to 0 for Integer, so (0, 0) means no usable position and the
            ' defaults apply.
            If FrmLeft = Nothing And FrmTop = Nothing Then
                FrmLeft = FORM_DEF_X
                FrmTop = FORM_DEF_Y
            End If
            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft
        Else
            If SEAppl IsNot Nothing Then
                If Change Then
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
                ' Once parented, Top and Left are relative to the host window rather than the
                ' screen.
                SetParent(ThisForm.Handle, SEAppl.hWnd)
                If Not Change Then
                    GetFormAppPosition(SEAppl, FrmLeft, FrmTop)
                    If FrmLeft = Nothing And FrmTop = Nothing Then
                        FrmLeft = FORM_DEF_X
                        FrmTop = FORM_DEF_Y
                    End If
                End If
                ThisForm.Top = FrmTop
                ThisForm.Left = FrmLeft
                ' Both deltas are 0 unless the form ends up somewhere other than where it was
                ' placed.
                TopDelta = FrmTop - ThisForm.Top
                LeftDelta = FrmLeft - ThisForm.Left
                If Change Then
                    Dim MyTop As Integer = FrmTop + TopDelta
                    Dim MyLeft As Integer = FrmLeft + LeftDelta
                    ' Re-validates against the host window; a position outside it falls back to
                    ' FORM_DEF_X/FORM_DEF_Y.
                    GetFormAppPosition(SEAppl, MyLeft, MyTop)
                    If MyLeft = Nothing And MyTop = Nothing Then
                        MyLeft = FORM_DEF_X
                        MyTop = FORM_DEF_Y
                    End If
                    ThisForm.Top = MyTop
                    ThisForm.Left = MyLeft
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
            End If
        End If
    End Sub

    Public Sub RemoveFormFromParent(ByRef ThisForm As Form)
        If ThisForm IsNot Nothing Then
            SetParent(ThisForm.Handle, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Docked forms add the deltas from the last SetFormMode so the result is in the same space
    ''' SetFormMode was given.
    ''' </summary>
    Public Sub GetCurrentLocation(ByRef ThisForm As Form, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating Then
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty Rectangle (all zero) when GetWindowRect fails; callers detect this through
    ''' Width and Height.
    ''' </summary>
    Public Function GetWindowRectangle(ByVal WinHandle As Integer) As System.Drawing.Rectangle
        Dim newRectangle As RECT
        Dim Result As Integer

        Result = GetWindowRect(WinHandle, newRectangle)

        If Result = 0 Then
            GetWindowRectangle = Nothing
        Else
            GetWindowRectangle = New System.Drawing.Rectangle(newRectangle.Left, newRectangle.Top, newRectangle.Right - newRectangle.Left, newRectangle.Bottom - newRectangle.Top)
        End If
    End Function

    ''' <summary>
    ''' Only the top-left point is tested; if no screen contains it, both coordinates become 0 so
    ''' the caller uses the defaults.
    ''' </summary>
    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)
        Dim Point As New System.Drawing.Point(xPos, yPos)
        Dim Found As Boolean

        Found = False
        For Each onescreen As Screen In Screen.AllScreens
            If onescreen.Bounds.Contains(Point) Then
                Found = True
            End If
        Next

        If Not Found Then
            xPos = Nothing
            yPos = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Checks a docked position against the host window. The tested point is the position shifted
    ''' by 4 and 65 pixels plus the window's screen origin; e.g. window at (100, 50) sized 800x600
    ''' with xPos 10, yPos 120 gives (114, 235), inside the rectangle trimmed to 790x590, so the
    ''' position is kept.
    ''' </summary>
    Private Sub GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPos As Integer, ByRef yPos As Integer)
        Dim ThisRectangle As Drawing.Rectangle
        Dim Point As System.Drawing.Point

        ThisRectangle = GetWindowRectangle(oApp.hWnd)
        Point = New System.Drawing.Point(xPos + 4 + ThisRectangle.Left, yPos + 65 + ThisRectangle.Top)
        ' A zero-size rectangle means GetWindowRect failed; both coordinates reset to 0.
        If ThisRectangle.Width = Nothing And ThisRectangle.Height = Nothing Then
            xPos = Nothing
            yPos = Nothing
        Else
            ' Trims 10 pixels from width and height, so a point in the last 10 pixels at the right
            ' or bottom counts as outside.
            If ThisRectangle.Width > FORM_DEF_X Then
                ThisRectangle.Width = ThisRectangle.Width - FORM_DEF_X
            End If
            If ThisRectangle.Height > FORM_DEF_X Then
                ThisRectangle.Height = ThisRectangle.Height - FORM_DEF_X
            End If
            If Not ThisRectangle.Contains(Point) Then
                xPos = Nothing
                yPos = Nothing
            End If
        End If

        ThisRectangle = Nothing
        Point = Nothing
    End Sub

#End Region

#Region "Language Handling"

    ''' <summary>
    ''' A start folder named "tools" (any case) puts the language files beside it, e.g. C:\X\Tools
    ''' gives C:\X\Languages; any other folder gets its own Languages subfolder.
    ''' </summary>
    Friend Function GetLanguageSource(Startpath As String) As String
        ' Extracts the Language path, depending on the path of the executing tool
        Dim ThisDir As New IO.DirectoryInfo(Startpath)
        Dim MyStart As String
        If ThisDir.Name.ToLower = "tools" Then
            MyStart = ThisDir.Parent.FullName
        Else
            MyStart = ThisDir.FullName
        End If
        MyStart = MyStart & "\Languages"

        GetLanguageSource = MyStart

        ThisDir = Nothing
    End Function

#End Region


    ''' <summary>
    ''' All logging members are empty; the WriteLog overloads exist only in DEBUG builds, so every
    ''' call to them must sit inside #If DEBUG.
    ''' </summary>
    Friend g_logging As DummyLogging = New DummyLogging

    Friend class DummyLogging
        Friend LoggingModule As String

        Friend Sub IndentLog()
        End Sub

        Friend Sub UnindentLog()
        End Sub

#If DEBUG Then
        Friend Sub WriteLog(ByVal msg As String)
        End Sub
#End If

#If DEBUG Then
        Friend Sub WriteLog(ByVal m As String, ByVal l As Integer, ByVal msg As String)
        End Sub
#End If

#If DEBUG Then
        Friend Sub WriteLog(ByVal l As Integer, ByVal msg As String)
        End Sub
#End If
    End Class

    Friend Function RegistryPath() As String
        ' Gives "VALRETIA\SE Tools\Version 219\Tools\SymCol", without the "Software\" prefix.
        Return "VALRETIA\SE Tools\Version " & MY_SE_VERSION & "\Tools\" & MY_SHORT_NAME
    End Function

    ''' <summary>
    ''' Version is read as a dot-separated string; the first field must parse as an Integer or -1 is
    ''' returned.
    ''' </summary>
    Friend Function GetSEVersion(ByVal Appl As SolidEdgeFramework_VALRETIA.Application) As Integer
        ' Extracts the SolidEdge major version number from the Application object
        ' Return -1 on error
        Dim SEVersion As String()
        SEVersion = Appl.Version.Split(".")
        If SEVersion.Length >= 0 Then
            Try
                Return CType(SEVersion(0), Integer)
            Catch ex As Exception
                GetSEVersion = -1
            End Try
        Else
            Return -1
        End If
    End Function

    Friend Function GetSEMPVersion(ByVal Appl As SolidEdgeFramework_VALRETIA.Application) As Integer
        ' Extracts the SolidEdge maintenance pack number from the Application object
        ' Return -1 on error
        Dim SEVersion As String()
        SEVersion = Appl.Version.Split(".")
        ' Needs at least three fields; the third is the maintenance pack.
        If SEVersion.Length >= 3 Then
            Try
                Return CType(SEVersion(2), Integer)
            Catch ex As Exception
                GetSEMPVersion = -1
            End Try
        Else
            Return -1
        End If
    End Function

    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
        ' Write a SolidEdge status bar message
        ' error in solidedge 18211
        Try
            SEAppl.StatusBar = text
        Catch ex As Exception
        End Try
    End Sub

    Friend Function GetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application) As String
        ' Read the current SolidEdge status bar message
        ' stg machen wegen solidedge spinner in 16411
        GetStatusBar = ""
        ' Returns "" whenever the host rejects the read.
        Try
            GetStatusBar = SEAppl.StatusBar
        Catch ex As Exception
        End Try
    End Function

    Friend Function GetSEObjectCOMType(ByRef SEObject As Object) As Integer
        ' Get the type (COM) of the supplied SolidEdge object 
        Try
            ' Late-bound read of the COM "Type" property; a null object or one without that
            ' property yields 0.
            GetSEObjectCOMType = CType(SEObject.GetType().InvokeMember("Type", BindingFlags.GetProperty, Nothing, SEObject, Nothing), Integer)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Friend Sub ReleaseCOM(ByVal this As Object)
        'This function mainly exists, because if you run a SE macro from a VBA'ish'-development
        'environment, the IDE uses the same instance of the VALRETIA_Framework.dll dll as the Macros
        'itself. So the COM objects of the macros are added to the collection and not automatically
        'released. As the IDE will release all objects on the COM objects collection at its unload,
        'it tries to release the IPFPreferences object of the macro, which will cause that this object
        'will be released 2 times (once by the IDE and once by the macros itself) which will cause 
        'sometimes a crash of VBA! Therefore the IPFPreferences in Dialogtracing (and maybe everywhere
        'you create such a object, do not forget to release the references.
        If this IsNot Nothing AndAlso Marshal.IsComObject(this) Then
            ' Decrements the runtime callable wrapper's reference count; the caller must not use
            ' the object afterwards.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub
End Module
