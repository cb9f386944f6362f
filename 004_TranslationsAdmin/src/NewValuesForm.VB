Imports System.Windows.Forms
Imports System.ComponentModel
Public Class NewValuesForm
    Property ValidateMethod As ValidateType = ValidateType.NoValidate      'ob mit validate zu prüfen ist und in welcher Weise
    Property TransEdit As LangTranslationsEdit
    Property CurrentCategory As String

    Enum ValidateType
        NoValidate
        ValidateCategory
        ValidateLanguage
        ValidateKey
    End Enum



    Private Sub NewValuesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub


    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        Visible = False
        Me.DialogResult = DialogResult.OK

    End Sub

    Private Sub TBoxValue1_Validating(sender As Object, e As CancelEventArgs) Handles TBoxValue1.Validating
        Dim valid As Boolean
        Dim messages As String = ""

        If TBoxValue1.Text.Length = 0 Then                            'Wenn nichs eingegeben, fertig, auch Error löschen
            ErrorProvider1.SetError(TBoxValue1, "")
            Exit Sub
        End If

        Select Case ValidateMethod
            Case ValidateType.ValidateKey
                valid = TransEdit.ValidKey(TBoxValue1.Text, CurrentCategory, messages)
            Case ValidateType.ValidateCategory
                valid = TransEdit.ValidCategory(TBoxValue1.Text, messages)
            Case ValidateType.ValidateLanguage
                valid = TransEdit.ValidLanguage(TBoxValue1.Text, TBoxValue2.Text, messages)
            Case Else
                valid = True
        End Select

        If Not valid Then
            e.Cancel = True
            TBoxValue1.Select(0, TBoxValue1.Text.Length)
            ErrorProvider1.SetError(TBoxValue1, messages)
        End If


    End Sub

    Private Sub TBoxValue1_Validated(sender As Object, e As EventArgs) Handles TBoxValue1.Validated
        ErrorProvider1.SetError(TBoxValue1, "")
    End Sub
End Class
