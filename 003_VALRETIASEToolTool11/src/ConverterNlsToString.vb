' WPF value converter that turns an NLS object bound as the source into the localized string whose
' key is passed as the converter parameter.
Imports System.Windows.Data
Imports VALRETIA.Framework.Text

Public Class ConverterNlsToString
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim ReturnValue As Object
        Dim Dummy As Integer
        ' And evaluates both tests; if either fails, UnsetValue tells the binding to use its
        ' fallback value.
        If TypeOf value Is NLS And TypeOf parameter Is String Then
            Dim NLSKey As String = CType(parameter, String)
            ReturnValue = CType(value, NLS).GetNLString(NLSKey, Dummy)
        Else
            ReturnValue = System.Windows.DependencyProperty.UnsetValue
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' One-way only: converting back always yields Nothing.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
