''' <summary>
''' Dialog hosting UcSurface1 for choosing a surface finish symbol. On load it sets localized
''' captions and the form mode and position, and, for a draft document only, binds a LocalWPFOptions
''' built from the active sheet as the control's DataContext. OK builds the symbol from the combo
''' boxes into _symbol, exposed through Symbol, saves the bound options back to the sheet and hides;
''' Abort only hides. Both set DialogResult and advance the current command's behavior handler with
''' the Next transition.
''' </summary>
Friend Class SurfaceDialog

    ''' <summary>
    ''' Starts as an empty SurfFinishSymb, so Symbol is not Nothing even if OK is never pressed.
    ''' </summary>
    Private _symbol As SurfFinishSymb = New SurfFinishSymb()
    Friend ReadOnly Property Symbol() As SurfFinishSymb
        Get
            Return _symbol
        End Get
    End Property



    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim mCount As Integer
        Me.Text = ToolNls.GetNLString("Cmd3.CmdText", mCount)
        If mCount > 0 Then Me.Text = "Surface Texture Summary"
        Me.Text = ToolNls.GetNLString("SurfaceDialog.DlgHeader", mCount)
        btnOK.Text = ToolNls.GetNLString("SurfaceDialog.BtnOK", mCount)
        BtnAbort.Text = ToolNls.GetNLString("SurfaceDialog.BtnAbort", mCount)


        ' These PrivateConfig position fields are the same ones handed to GetCurrentLocation on
        ' hide and close.
        SetFormMode(Me, _
                    SEApplication, _
                    False, _
                    MyCommands.CurrentCommand.CmdDefinition.DialogFloating, _
                    ToolOptions.PrivateConfig.Form1Left, _
                    ToolOptions.PrivateConfig.Form1Top)

        ' Symbol aus Zeichnung lesen

        Dim SheetSurf As SolidEdgeDraft_VALRETIA.Sheet = Nothing

        ' kann nur bei Zeichnungen aufgerufen werden
        If SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
            ' The DataContext is set only here, only for a draft; btnOK_Click casts it back to
            ' LocalWPFOptions.
            SheetSurf = CType(SEApplication.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument).ActiveSheet
            UcSurface1.DataContext = New LocalWPFOptions(ToolOptions.GlobalConfig, ToolNls, SheetSurf)
        End If

        ReleaseCOM(SheetSurf)
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Zwischenspeicher
        Dim SheetSurf As SolidEdgeDraft_VALRETIA.Sheet = Nothing
        DialogResult = System.Windows.Forms.DialogResult.OK

        ' Text aus GUI holen
        Dim ucontext As LocalWPFOptions
        ucontext = CType(UcSurface1.DataContext, LocalWPFOptions)


        ' The symbol is built before the save and does not depend on it succeeding.
        GetStartSymbol()
        ' Any failure in the cast or the save is swallowed, and the dialog still hides and
        ' advances.
        Try
            SheetSurf = CType(SEApplication.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument).ActiveSheet
            ucontext.SaveDataToSheet(SheetSurf)

            ReleaseCOM(SheetSurf)
        Catch ex As Exception

        End Try
        Me.Hide()
        MyCommands.CurrentCommand.BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
    End Sub

    Private Sub BtnAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAbort.Click
        DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.Hide()
        MyCommands.CurrentCommand.BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
    End Sub

    Private Sub SurfaceDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        GetCurrentLocation(Me, _
                           MyCommands.CurrentCommand.CmdDefinition.DialogFloating, _
                           ToolOptions.PrivateConfig.Form1Left, _
                           ToolOptions.PrivateConfig.Form1Top)
    End Sub


    ''' <summary>
    ''' Both buttons hide rather than close, so the position is also captured whenever the form
    ''' becomes invisible.
    ''' </summary>
    Private Sub SurfaceDialog_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            If MyCommands.CurrentCommand.CmdDefinition.DoMouseEvents = True Then

            End If
        Else
            GetCurrentLocation(Me, _
                               MyCommands.CurrentCommand.CmdDefinition.DialogFloating, _
                               ToolOptions.PrivateConfig.Form1Left, _
                               ToolOptions.PrivateConfig.Form1Top)
        End If
    End Sub


    ''' <summary>
    ''' For each text the selected item wins and the typed text is used only when that gives
    ''' nothing; each "/" becomes a carriage return, so "a/b" is stored as a, CR, b.
    ''' </summary>
    Private Function GetStartSymbol()

        _symbol = New SurfFinishSymb

        If UcSurface1.comboSurfaceRoughness.SelectedItem IsNot Nothing Then

            _symbol.SamplingLength = CStr(UcSurface1.comboSurfaceRoughness.SelectedItem.Replace("/", vbCr))
        End If
        If String.IsNullOrEmpty(_symbol.SamplingLength) And Not String.IsNullOrEmpty(UcSurface1.comboSurfaceRoughness.Text) Then
            _symbol.SamplingLength = UcSurface1.comboSurfaceRoughness.Text.Replace("/", vbCr)
        End If
        If UcSurface1.comboProductionMethod.SelectedItem IsNot Nothing Then
            _symbol.ProductionMethod = CStr(UcSurface1.comboProductionMethod.SelectedItem.Replace("/", vbCr))
        End If
        If String.IsNullOrEmpty(_symbol.ProductionMethod) And Not String.IsNullOrEmpty(UcSurface1.comboProductionMethod.Text) Then
            _symbol.ProductionMethod = UcSurface1.comboProductionMethod.Text.Replace("/", vbCr)
        End If

        Dim Options As Boolean
        ' Options is true when either text is non-empty and chooses which type of each pair below
        ' is used.
        Options = (Not String.IsNullOrEmpty(_symbol.SamplingLength)) Or (Not String.IsNullOrEmpty(_symbol.ProductionMethod))

        ' Symboltyp fesstellen
        Select Case UcSurface1.comboSymbol.SelectedIndex
            ' Indexes 0, 1 and 2 each map to a raw numeric type when Options is true and a named
            ' constant otherwise; any other index leaves the type the new SurfFinishSymb set.
            Case 0
                If Options Then
                    _symbol.SurfaceFinishSymbol = CType(6, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants)
                Else
                    _symbol.SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTexureRemovalProhibited
                End If
            Case 1
                If Options Then
                    _symbol.SurfaceFinishSymbol = CType(4, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants)
                Else
                    _symbol.SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTexureBasic
                End If
            Case 2
                If Options Then
                    _symbol.SurfaceFinishSymbol = CType(5, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants)
                Else
                    _symbol.SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTextureRemovalRequired
                End If
        End Select


        Return _symbol
    End Function
End Class
