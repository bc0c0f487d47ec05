Imports Engine_PCDLRN

''' <summary>
''' Three lookups turn a characteristic into a display glyph. GetPcdShortSymbol keys on the DimType
''' text, while GetSymbol and GetShortSymbol key on the K2009 code string. All three share the same
''' fallbacks: a default glyph when no case matches, and Nothing when an exception is thrown.
''' </summary>
Friend Module Mdl_Symbol
    ''' <summary>
    ''' Matches DimType against whole type names, and several related names share one glyph. For
    ''' example, "FLATNESS", "FLATNESS_LOCATION" and "TRUE_FLATNESS_LOCATION" all yield the same
    ''' result.
    ''' </summary>
    Public Function GetPcdShortSymbol(cDim As Characteristic) As String
        Try
            ' A Nothing cDim throws on DimType and ends in the Catch. A Nothing DimType compares
            ' equal to an empty string in Visual Basic, so it matches no case and reaches the
            ' default glyph.
            Select Case cDim.DimType
                Case "ANGULARITY"
                    Return "⌇"
                Case "PERPENDICULARITY"
                    Return "⌈"
                Case "FLATNESS", "FLATNESS_LOCATION", "TRUE_FLATNESS_LOCATION"
                    Return "⌁"
                Case "PROFILE", "PROFILE_SURFACE"
                    Return "⌅"
                Case "ROUNDNESS", "CIRCULARITY", "ROUNDNESS_LOCATION", "TRUE_ROUNDNESS_LOCATION"
                    Return "⌂"
                Case "PARALLELISM"
                    Return "⌉"
                Case "CYLINDRICITY"
                    Return "⌃"
                Case "RUNOUT", "CIRCULAR_RUNOUT"
                    Return "⌍"
                Case "SYMMETRY"
                    Return "⌌"
                Case "POSITION", "TRUE_DIAM_LOCATION"
                    Return "⌊"
                Case "PROFILE_LINE"
                    Return "⌄"
                Case "D_LOCATION", "TRUE_D1_LOCATION", "TRUE_D2_LOCATION", "TRUE_D3_LOCATION", "TRUE_DF_LOCATION"
                    Return "⌕"
                Case "CONCENTRICITY"
                    Return "⌋"
                Case "COAXIALITY"
                    Return "⌖"
                Case "SIZE"
                    Return "⌛"
                Case "TOTAL_RUNOUT"
                    Return "⌎"
                Case "STRAIGHTNESS", "STRAIGHTNESS_LOCATION", "TRUE_STRAIGHTNESS_LOCATION"
                    Return "⌀"
                'SPECIAL TEST
                Case "THICKNESS_GAGE"
                    Return "⍕"
                Case "READ_TEMPERATURE"
                    Return "⌿"
                ' The per-axis and part temperature names return the same glyph as
                ' READ_TEMPERATURE.
                Case "X_TEMPERATURE", "Y_TEMPERATURE", "Z_TEMPERATURE", "PART_TEMPERATURE"
                    Return "⌿"
                ' Location, 2D and 3D angle types share one glyph, which GetSymbol and
                ' GetShortSymbol also return for codes 203 and 206.
                Case "A_LOCATION", "2D_ANGLE", "3D_ANGLE"
                    Return "⌘"
                Case "DISTANCE_GAGE", "2D_DISTANCE", "3D_DISTANCE"
                    Return "⇿"
                Case "CALIPER"
                    Return "⌞"
                Case "KEYIN"
                    Return "⌝"
            End Select
            ' Any DimType not listed above, including an empty one, ends here with the default
            ' glyph.
            Return "⌜"
        Catch ex As Exception
            ' Failure yields Nothing rather than the default glyph, so callers must handle a
            ' Nothing result separately from an unknown type.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns bracketed glyphs for codes 100–113, 118 and 663. Codes 202, 207 and 208 append the
    ''' characteristic's nominal value after a space.
    ''' </summary>
    Public Function GetSymbol(curChar As Characteristic) As String
        Try
            ' The null-conditional means a missing KField gives Nothing. That matches no case and
            ' falls to the default glyph instead of throwing, while a Nothing curChar still throws
            ' and returns Nothing. The codes are compared as strings, so "100" matches but " 100"
            ' does not.
            Select Case curChar.KField?.K2009
                Case "100"
                    Return "[⌠]"
                Case "101"
                    Return "[⌡]"
                Case "102"
                    Return "[⌢]"
                Case "103"
                    Return "[⌣]"
                Case "104"
                    Return "[⌤]"
                Case "105"
                    Return "[⌥]"
                Case "106"
                    Return "[⌧]"
                Case "107"
                    Return "[⌨]"
                Case "108"
                    Return "[〈]"
                Case "109"
                    Return "[〉]"
                Case "110"
                    Return "[⌫]"
                Case "111"
                    Return "[⌬]"
                Case "112"
                    Return "[⌭]"
                Case "113"
                    Return "[⌮]"
                Case "117"
                    ' Codes 117, 120, 121, 122 and 201 return the same glyph as the default,
                    ' listed explicitly.
                    Return "⌜"
                Case "118"
                    Return "[⌮]"
                Case "120"
                    Return "⌜"
                Case "121"
                    Return "⌜"
                Case "122"
                    Return "⌜"
                Case "200" 'Dim AS Single
                    Return "⭰⭲"
                Case "201"
                    Return "⌜"
                Case "202"
                    ' The nominal is formatted by string interpolation. For example, a NOM of 45
                    ' gives "⌕ 45", and a Nothing NOM leaves only the glyph and a trailing space.
                    Return $"⌕ {curChar.NOM}"
                Case "203"
                    Return "⌘"
                Case "206"
                    Return "⌘"
                Case "207" 'Quadrant θ
                    Return $"⌕ {curChar.NOM}"
                Case "208" 'Quadrant R
                    Return $"⌕ {curChar.NOM}"
                Case "230" 'Thickness
                    Return "⍕"
                Case "250" 'Read Temperature
                    Return "⌿"
                Case "251" 'Read Temperature
                    Return "⌿"
                Case "663"
                    Return "[⌶]"
            End Select
            ' Codes not listed, such as 149 or 232, reach this default even though GetShortSymbol
            ' gives them their own glyphs.
            Return "⌜"
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Uses the same K2009 key as GetSymbol but returns a single unbracketed glyph without the
    ''' nominal, and it covers extra codes 149, 171, 172 and 232–234.
    ''' </summary>
    Public Function GetShortSymbol(curChar As Characteristic) As String
        Try
            ' As in GetSymbol, a missing KField falls through to the default rather than failing.
            Select Case curChar.KField?.K2009
                Case "100"
                    Return "⌀"
                Case "101"
                    Return "⌁"
                Case "102"
                    Return "⌂"
                Case "103"
                    Return "⌃"
                Case "104"
                    Return "⌄"
                Case "105"
                    Return "⌅"
                Case "106"
                    Return "⌇"
                Case "107"
                    Return "⌈"
                Case "108"
                    Return "⌉"
                Case "109"
                    Return "⌊"
                Case "110"
                    Return "⌋"
                Case "111"
                    Return "⌌"
                Case "112"
                    Return "⌍"
                Case "113"
                    Return "⌎"
                Case "117"
                    Return "⌜"
                Case "118"
                    ' Code 118 shares the glyph of code 113, mirroring GetSymbol, where both map
                    ' to the same bracketed glyph.
                    Return "⌎"
                Case "120"
                    Return "⌜" 'FlatnessLocation
                Case "121"
                    Return "⌜" 'ProfileSurface
                Case "122"
                    Return "⌜" 'ParallelismBottomUp
                Case "149"
                    Return "⇿"  'Dim AS Single
                Case "171"
                    Return "⇿"  'Narrowband Dim AS Single
                Case "172"
                    Return "⌘"  'User Angular AS Single
                Case "200"
                    ' Codes 149, 171 and 200 all return this glyph here, while GetSymbol returns a
                    ' different two-character string for 200.
                    Return "⇿"  'Dim AS Single
                Case "201"
                    Return "⌜"  'Flatness
                Case "202"
                    Return "⌕"  'Gage Nominal θ Quadrant
                Case "203"
                    Return "⌘"  'A Location Dimension Deviation
                Case "206"
                    Return "⌘"  '3D Angle
                Case "207"
                    Return "⌕"  'Gage Nominal θ Quadrant
                Case "208"
                    Return "⌕"  'Gage Nominal R Quadrant
                Case "230"
                    Return "⍕" 'Thickness
                Case "232"
                    Return "⌕" 'X driven probe 3D
                Case "233"
                    Return "⌕" 'Y driven probe 3D
                Case "234"
                    Return "⌕" 'Z driven probe 3D
                Case "250"
                    Return "⌿"  'Read Temperature
                Case "251"
                    Return "⌿"  'Read Temperature
                Case "663"
                    ' The two K2009 lookups return different glyphs for 663.
                    Return "⌖"  'Coaxiality
            End Select
            ' Unmatched codes and a missing KField both end here.
            Return "⌜"
        Catch ex As Exception
            ' Only an exception, for example from a Nothing curChar, produces Nothing.
            Return Nothing
        End Try
    End Function
End Module
