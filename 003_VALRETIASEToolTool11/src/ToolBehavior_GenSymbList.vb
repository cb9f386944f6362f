''' <summary>
''' Draws symbols, built from a default symbol and a placeholder list, onto the active sheet of a
''' draft document. InitStep accepts only draft documents, adds the command's dialog when DoDialog
''' is set, and asks the handler for the next step. SwitchFunction then chooses the route: model
''' data that loads cleanly jumps to step 3 with its symbol and placeholders. Interactive mode, a
''' missing model or a tolerated link error instead set _AskUser, take the configured placeholders
''' and go to the dialog at step 2. The fields carry the document, symbol, placeholders and _AskUser
''' from step to step.
''' </summary>
Friend Class ToolBehavior_GenSymbList
    Inherits StandardCommandBehavior

    Private _SEDraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument
    Private _NameUngekennzOberflaechen As String
    ''' <summary>
    ''' Replaced either by the configured placeholder list or by the list passed through
    ''' getPartInfos.
    ''' </summary>
    Private _Placeholders As Object = New System.Collections.Generic.List(Of String)
    ''' <summary>
    ''' Held As Object, so GetSymbolFromString is bound at run time; step 3 replaces it with the
    ''' dialog's symbol when the user is asked.
    ''' </summary>
    Private _DefaultSymbol As Object = New SurfFinishSymb
    ''' <summary>
    ''' Set on each route to the dialog step; step 3 then draws only after the dialog closes with
    ''' OK.
    ''' </summary>
    Private _AskUser As Boolean = False

    Private Property NameUngekennzOberflaechen() As String
        Get
            Return _NameUngekennzOberflaechen
        End Get
        Set(ByVal value As String)
            _NameUngekennzOberflaechen = value
        End Set
    End Property

    Public Overrides ReadOnly Property StepStatesType() As System.Type
        Get
            Return GetType(CommandStepStates)
        End Get
    End Property

    Friend Overrides Function InitStep(ByVal SController As BehaviorHandler) As BehaviorHandler.StateResult
        SController.UserPrompt = ""
        ' A command with DoDialog set needs a type in DialogTypes, or reading entry 0 throws. The
        ' dialog is added before the document check below.
        If SController.CmdDefinition.DoDialog Then
            SController.Parent.Dialogs.Add(Activator.CreateInstance(SController.CmdDefinition.DialogTypes(0)))
        End If
        Dim ReturnValue As BehaviorHandler.StateResult
        ' Any other document type returns Error without asking for a step switch.
        If VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
            _SEDraftDoc = VALRETIATool.SEApplication.ActiveDocument
            SController.FormHiddenBySteps = True
            SController.ActivateDialog(0)
            ReturnValue = SController.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
        Else
            ReturnValue = BehaviorHandler.StateResult.Error
        End If
        Return ReturnValue
    End Function

    Friend Overrides Function SwitchFunction(ByVal SController As BehaviorHandler, ByVal NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.StateResult
        Dim ReturnValue As BehaviorHandler.StateResult = BehaviorHandler.StateResult.Continue
        Dim ErrorText As String
        Dim ModelMissing As Boolean

        ' NewStep is cast to the step enum; a value outside 0 to 3 matches no case and returns
        ' Continue.
        Select Case CType(NewStep, CommandStepStates)
            Case CommandStepStates.STEP_Idle
                SController.UserPrompt = ""

            Case CommandStepStates.STEP_TestCondition
                ErrorText = ""
                ' For example, with source Model, a good link and a present model the command goes
                ' to step 3. A broken link with DataSourceStopAtModelError set shows the text and
                ' aborts, and a broken link otherwise, or source Interactive, goes to step 2. A
                ' source that is neither Model nor Interactive keeps Continue and leaves
                ' SwitchToStep as passed.
                If VALRETIATool.ToolOptions.GlobalConfig.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Model Then
                    If Not ModulePart.IsModelLinkOK(VALRETIATool.SEApplication.ActiveDocument, VALRETIATool.ToolOptions.GlobalConfig, VALRETIATool.ToolNls, False, ModelMissing, ErrorText) Then
                        If VALRETIATool.ToolOptions.GlobalConfig.DataSourceStopAtModelError Then
                            MsgBox(ErrorText)
                            ReturnValue = BehaviorHandler.StateResult.Abort
                        Else
                            _AskUser = True
                            _Placeholders = VALRETIATool.ToolOptions.GlobalConfig.ListPlaceholderDefinitions
                            SwitchToStep = 2
                            ReturnValue = BehaviorHandler.StateResult.Continue
                        End If
                    Else
                        Dim SymbolText As String = ""
                        ' IsModelLinkOK can pass while still reporting ModelMissing; in that case
                        ' the user is asked too.
                        If Not ModelMissing Then
                            If ModulePart.getPartInfos(_SEDraftDoc, VALRETIATool.ToolOptions.GlobalConfig, VALRETIATool.ToolNls, SymbolText, _Placeholders, ErrorText) Then
                                ' The symbol text returned by getPartInfos becomes the default
                                ' symbol drawn at step 3.
                                _DefaultSymbol.GetSymbolFromString(SymbolText)
                                SwitchToStep = 3
                                ReturnValue = BehaviorHandler.StateResult.Continue
                            Else
                                MsgBox(ErrorText)
                                ReturnValue = BehaviorHandler.StateResult.Abort
                            End If
                        Else
                            _AskUser = True
                            _Placeholders = VALRETIATool.ToolOptions.GlobalConfig.ListPlaceholderDefinitions
                            SwitchToStep = 2
                            ReturnValue = BehaviorHandler.StateResult.Continue
                        End If
                    End If
                ElseIf VALRETIATool.ToolOptions.GlobalConfig.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Interactive Then
                    _AskUser = True
                    _Placeholders = VALRETIATool.ToolOptions.GlobalConfig.ListPlaceholderDefinitions
                    SwitchToStep = 2
                    ReturnValue = BehaviorHandler.StateResult.Continue
                End If

            Case CommandStepStates.STEP_Dialog
                ' Shows the form that InitStep hid; its result is read at step 3.
                SController.FormHiddenBySteps = False

            Case CommandStepStates.STEP_GenSymbList
                If _SEDraftDoc IsNot Nothing Then
                    If _AskUser Then
                        ' Cancelling the dialog skips drawing altogether.
                        If SController.Parent.ActiveDialog.DialogResult = DialogResult.OK Then
                            _DefaultSymbol = DialogSymbol(SController.Parent.ActiveDialog)
                            ModuleDrawSymbols.DrawSymbolsOnActiveSheet(_SEDraftDoc, _DefaultSymbol, _Placeholders)
                        End If
                    Else
                        ModuleDrawSymbols.DrawSymbolsOnActiveSheet(_SEDraftDoc, _DefaultSymbol, _Placeholders)
                    End If
                End If
                ' Abort is returned whether or not anything was drawn.
                ReturnValue = BehaviorHandler.StateResult.Abort
        End Select

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Overrides the base so deactivation shows no message and does nothing.
    ''' </summary>
    Friend Overrides Sub DeactivateEventFunction(ByVal SController As BehaviorHandler)
    End Sub

    Friend Overrides Sub ReactivateEventFunction(ByVal SController As BehaviorHandler)
        Dim oAppl As SolidEdgeFramework_VALRETIA.Application = VALRETIATool.SEApplication
        ' On reactivation the status bar gets back the current prompt.
        SetStatusBar(oAppl, SController.UserPrompt)
    End Sub

    Friend Overrides Function MouseClickFunction(ByVal SController As BehaviorHandler, ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As BehaviorHandler.StateResult
        ' Clicks are ignored and return Continue instead of the base NotImplemented.
        Dim ReturnValue As BehaviorHandler.StateResult = BehaviorHandler.StateResult.Continue
        Return ReturnValue
    End Function

    ''' <summary>
    ''' The symbol chosen in the dialog. The steps name SurfaceDialog only here and through the
    ''' command's DialogTypes, so that a runtime without its WPF host types still runs them when the
    ''' command has no dialog.
    ''' </summary>
    Private Shared Function DialogSymbol(ByVal Dialog As System.Windows.Forms.Form) As SurfFinishSymb
        Return CType(Dialog, SurfaceDialog).Symbol
    End Function

    Friend Enum CommandStepStates As Integer
        STEP_Idle = 0
        STEP_TestCondition = 1
        STEP_Dialog = 2
        STEP_GenSymbList = 3
    End Enum
End Class
