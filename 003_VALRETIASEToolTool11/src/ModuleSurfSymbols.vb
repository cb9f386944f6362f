' Collects the surface finish symbols of a drawing sheet into a dictionary keyed by each symbol's
' Key, skipping those that the tool options exclude. getSymbols copies each COM symbol into a
' SurfFinishSymb. The two exclusion helpers then test that copy against lists of
' regular-expression patterns from the options. Placeholder symbols bypass both exclusion lists.
Imports System.Text.RegularExpressions

Friend Module ModuleSurfSymbols

    ''' <summary>
    ''' Reads all Surface Finish Symbols on a sheet and returns them as dictionary.
    ''' Excluded symbols are not being read.
    ''' </summary>
    ''' <param name="oSheet">Solid Edge sheet</param>
    ''' <param name="GOptions">tool options class</param>
    ''' <returns>dictionary [surface symbol key, surface symbol]</returns>
    ''' <remarks></remarks>
    Friend Function getSymbols(ByVal oSheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal GOptions As ToolGlobalPreferences) As Dictionary(Of String, SurfFinishSymb)
        Dim oSymbols As SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbols
        Dim oSymbol As SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbol
        Dim FinishSymbol As SurfFinishSymb = Nothing
        Dim SymbolDic As New Dictionary(Of String, SurfFinishSymb)
        oSymbols = oSheet.SurfaceFinishSymbols
        Try

            ' add all symbols to dictionary
            For i As Integer = 1 To oSymbols.Count
                oSymbol = oSymbols.Item(i)
                If Not oSymbol Is Nothing Then
                    Try
                        FinishSymbol = New SurfFinishSymb
                        FinishSymbol.ReadValues(oSymbol)
                    Catch ex As Exception

                    Finally
                        ReleaseCOM(oSymbol)
                    End Try

                    ' place only those symbols, that are not to be excluded
                    If FinishSymbol.IsPlaceholder _
                        OrElse (
                            Not ExcludeSymbolByRoughness(FinishSymbol, GOptions.ListSurfaceRoughnessExcludes) _
                            And Not ExcludeSymbolByProductionMethod(FinishSymbol, GOptions.ListProductionMethodExcludes)
                            ) Then
                        Dim key As String
                        key = FinishSymbol.Key
                        If key <> "" And Not SymbolDic.ContainsKey(key) Then
                            SymbolDic.Add(key, FinishSymbol)
                        End If
                    End If

                End If
            Next
        Catch ex As Exception
        Finally
            ReleaseCOM(oSymbols)
        End Try
        Return SymbolDic
    End Function

    ''' <summary>
    ''' Each pattern is an unanchored regular expression, so a partial match excludes: pattern
    ''' "mill" excludes method "milled". An empty list excludes nothing.
    ''' </summary>
    Private Function ExcludeSymbolByProductionMethod(ByVal ThisSymbol As SurfFinishSymb, _
                                                      ByVal ExcludeList As List(Of String)) As Boolean
        Dim IsExcluded As Boolean = False

        For Each searchString As String In ExcludeList
            If Regex.Match(ThisSymbol.ProductionMethod, searchString).Success Then
                IsExcluded = True
                Exit For
            End If
        Next

        Return IsExcluded
    End Function
    ''' <summary>
    ''' Matches against SamplingLength, which after ReadValues holds the normalized roughness text
    ''' such as "Ra 3,2", so a pattern "^Ra" excludes every Ra symbol that is not a placeholder.
    ''' </summary>
    Private Function ExcludeSymbolByRoughness(ByVal ThisSymbol As SurfFinishSymb, _
                                              ByVal ExcludeList As List(Of String)) As Boolean
        Dim IsExcluded As Boolean = False

        For Each searchString As String In ExcludeList
            If Regex.Match(ThisSymbol.SamplingLength, searchString).Success Then
                IsExcluded = True
                Exit For
            End If
        Next
        Return IsExcluded
    End Function

End Module
