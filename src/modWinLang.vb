''' <summary>
''' Converts between Windows locale identifiers and the symbolic LANG_ and SUBLANG_ names that
''' describe them. LcidForLangSubLang turns a language and a sublanguage, each given as a name or as
''' a numeric string, into one integer: the language sits in the low ten bits and the sublanguage
''' sits above them. LangSubLangForLcid splits an integer the same way and looks each half up in its
''' own table. The two routines share no state and can be called in any order. The reverse direction
''' sees only the sublanguage number, never which language it belongs to, so it returns one fixed
''' name per number; every such name maps back to the same number in the forward table.
''' </summary>
Module modWinLang
    '  Return the integer value for language / sublanguage combination.
    Public Function LcidForLangSubLang(Lang As String, SubLang As String) As Integer

        ' Primary language number; it ends up unshifted in the low ten bits of the result, so it
        ' is meant to stay within 0 to &H3FF.
        Dim L As Integer
        ' Sublanguage number; it is multiplied by 1024 at the end, which places it starting at bit
        ' 10 of the result.
        Dim SL As Integer

        ' SEE:  http://msdn.microsoft.com/en-us/library/dd318693(VS.85).aspx
        If IsNumeric(Lang) Then
            ' A numeric string is used as given, with no range check and no masking, so a language
            ' number above &H3FF would spill into the sublanguage bits. CInt rounds fractional
            ' text and throws OverflowException for numbers outside the Integer range.
            L = CInt(Lang)
        Else
            ' Name lookup for the primary language. Each listed name maps to one fixed number, and
            ' the reverse table in LangSubLangForLcid holds the same pairs.
            Select Case Lang
                Case "LANG_NEUTRAL"
                    L = 0
                Case "LANG_INVARIANT"
                    L = &H7F
                Case "LANG_AFRIKAANS"
                    L = &H36
                Case "LANG_ALBANIAN"
                    L = &H1C
                Case "LANG_ARABIC"
                    L = &H1
                Case "LANG_ARMENIAN"
                    L = &H2B
                Case "LANG_ASSAMESE"
                    L = &H4D
                Case "LANG_AZERI"
                    L = &H2C
                Case "LANG_BASQUE"
                    L = &H2D
                Case "LANG_BELARUSIAN"
                    L = &H23
                Case "LANG_BENGALI"
                    L = &H45
                Case "LANG_BULGARIAN"
                    L = &H2
                Case "LANG_CATALAN"
                    L = &H3
                Case "LANG_CHINESE"
                    L = &H4
                Case "LANG_CROATIAN"
                    L = &H1A
                Case "LANG_CZECH"
                    L = &H5
                Case "LANG_DANISH"
                    L = &H6
                Case "LANG_DIVEHI"
                    L = &H65
                Case "LANG_DUTCH"
                    L = &H13
                Case "LANG_ENGLISH"
                    L = &H9
                Case "LANG_ESTONIAN"
                    L = &H25
                Case "LANG_FAEROESE"
                    L = &H38
                Case "LANG_FARSI"
                    L = &H29
                Case "LANG_FINNISH"
                    L = &HB
                Case "LANG_FRENCH"
                    L = &HC
                Case "LANG_GALICIAN"
                    L = &H56
                Case "LANG_GEORGIAN"
                    L = &H37
                Case "LANG_GERMAN"
                    L = &H7
                Case "LANG_GREEK"
                    L = &H8
                Case "LANG_GUJARATI"
                    L = &H47
                Case "LANG_HEBREW"
                    L = &HD
                Case "LANG_HINDI"
                    L = &H39
                Case "LANG_HUNGARIAN"
                    L = &HE
                Case "LANG_ICELANDIC"
                    L = &HF
                Case "LANG_INDONESIAN"
                    L = &H21
                Case "LANG_ITALIAN"
                    L = &H10
                Case "LANG_JAPANESE"
                    L = &H11
                Case "LANG_KANNADA"
                    L = &H4B
                Case "LANG_KASHMIRI"
                    L = &H60
                Case "LANG_KAZAK"
                    L = &H3F
                Case "LANG_KONKANI"
                    L = &H57
                Case "LANG_KOREAN"
                    L = &H12
                Case "LANG_KYRGYZ"
                    L = &H40
                Case "LANG_LATVIAN"
                    L = &H26
                Case "LANG_LITHUANIAN"
                    L = &H27
                Case "LANG_MACEDONIAN"
                    L = &H2F
                Case "LANG_MALAY"
                    L = &H3E
                Case "LANG_MALAYALAM"
                    L = &H4C
                Case "LANG_MANIPURI"
                    L = &H58
                Case "LANG_MARATHI"
                    L = &H4E
                Case "LANG_MONGOLIAN"
                    L = &H50
                Case "LANG_NEPALI"
                    L = &H61
                Case "LANG_NORWEGIAN"
                    L = &H14
                Case "LANG_ORIYA"
                    L = &H48
                Case "LANG_POLISH"
                    L = &H15
                Case "LANG_PORTUGUESE"
                    L = &H16
                Case "LANG_PUNJABI"
                    L = &H46
                Case "LANG_ROMANIAN"
                    L = &H18
                Case "LANG_RUSSIAN"
                    L = &H19
                Case "LANG_SANSKRIT"
                    L = &H4F
                ' Gets &H1A, the same number as LANG_CROATIAN. When that number is converted back
                ' to names, the result is therefore LANG_CROATIAN.
                Case "LANG_SERBIAN"
                    L = &H1A
                Case "LANG_SINDHI"
                    L = &H59
                Case "LANG_SLOVAK"
                    L = &H1B
                Case "LANG_SLOVENIAN"
                    L = &H24
                Case "LANG_SPANISH"
                    L = &HA
                Case "LANG_SWAHILI"
                    L = &H41
                Case "LANG_SWEDISH"
                    L = &H1D
                Case "LANG_SYRIAC"
                    L = &H5A
                Case "LANG_TAMIL"
                    L = &H49
                Case "LANG_TATAR"
                    L = &H44
                Case "LANG_TELUGU"
                    L = &H4A
                Case "LANG_THAI"
                    L = &H1E
                Case "LANG_TURKISH"
                    L = &H1F
                Case "LANG_UKRAINIAN"
                    L = &H22
                Case "LANG_URDU"
                    L = &H20
                Case "LANG_UZBEK"
                    L = &H43
                Case "LANG_VIETNAMESE"
                    L = &H2A
                ' Any name not listed, for example a misspelled one, falls back to 0, the same
                ' value as LANG_NEUTRAL. No error is raised, so a bad name cannot be told apart
                ' from a neutral language by the result.
                Case Else
                    L = 0
            End Select
        End If

        ' The sublanguage gets the same treatment as the language: a numeric string goes through
        ' CInt unchecked, and otherwise the name is looked up below.
        If IsNumeric(SubLang) Then
            SL = CInt(SubLang)
        Else
            ' Sublanguage numbers are counted separately within each language, so many names share
            ' one number. For example, SUBLANG_DEFAULT, SUBLANG_ENGLISH_US and SUBLANG_FRENCH all
            ' give 1. The result depends only on that number, not on whether the name fits the
            ' chosen language.
            Select Case SubLang
                Case "SUBLANG_NEUTRAL"
                    SL = 0
                Case "SUBLANG_DEFAULT"
                    SL = &H1
                Case "SUBLANG_SYS_DEFAULT"
                    SL = &H2
                Case "SUBLANG_ARABIC_SAUDI_ARABIA"
                    SL = &H1
                Case "SUBLANG_ARABIC_IRAQ"
                    SL = &H2
                Case "SUBLANG_ARABIC_EGYPT"
                    SL = &H3
                Case "SUBLANG_ARABIC_LIBYA"
                    SL = &H4
                Case "SUBLANG_ARABIC_ALGERIA"
                    SL = &H5
                Case "SUBLANG_ARABIC_MOROCCO"
                    SL = &H6
                Case "SUBLANG_ARABIC_TUNISIA"
                    SL = &H7
                Case "SUBLANG_ARABIC_OMAN"
                    SL = &H8
                Case "SUBLANG_ARABIC_YEMEN"
                    SL = &H9
                Case "SUBLANG_ARABIC_SYRIA"
                    SL = &HA
                Case "SUBLANG_ARABIC_JORDAN"
                    SL = &HB
                Case "SUBLANG_ARABIC_LEBANON"
                    SL = &HC
                Case "SUBLANG_ARABIC_KUWAIT"
                    SL = &HD
                Case "SUBLANG_ARABIC_UAE"
                    SL = &HE
                Case "SUBLANG_ARABIC_BAHRAIN"
                    SL = &HF
                Case "SUBLANG_ARABIC_QATAR"
                    SL = &H10
                Case "SUBLANG_AZERI_LATIN"
                    SL = &H1
                Case "SUBLANG_AZERI_CYRILLIC"
                    SL = &H2
                Case "SUBLANG_CHINESE_TRADITIONAL"
                    SL = &H1
                Case "SUBLANG_CHINESE_SIMPLIFIED"
                    SL = &H2
                Case "SUBLANG_CHINESE_HONGKONG"
                    SL = &H3
                Case "SUBLANG_CHINESE_SINGAPORE"
                    SL = &H4
                Case "SUBLANG_CHINESE_MACAU"
                    SL = &H5
                Case "SUBLANG_DUTCH"
                    SL = &H1
                Case "SUBLANG_DUTCH_BELGIAN"
                    SL = &H2
                Case "SUBLANG_ENGLISH_US"
                    SL = &H1
                Case "SUBLANG_ENGLISH_UK"
                    SL = &H2
                Case "SUBLANG_ENGLISH_AUS"
                    SL = &H3
                Case "SUBLANG_ENGLISH_CAN"
                    SL = &H4
                Case "SUBLANG_ENGLISH_NZ"
                    SL = &H5
                Case "SUBLANG_ENGLISH_EIRE"
                    SL = &H6
                Case "SUBLANG_ENGLISH_SOUTH_AFRICA"
                    SL = &H7
                Case "SUBLANG_ENGLISH_JAMAICA"
                    SL = &H8
                Case "SUBLANG_ENGLISH_CARIBBEAN"
                    SL = &H9
                Case "SUBLANG_ENGLISH_BELIZE"
                    SL = &HA
                Case "SUBLANG_ENGLISH_TRINIDAD"
                    SL = &HB
                Case "SUBLANG_ENGLISH_ZIMBABWE"
                    SL = &HC
                Case "SUBLANG_ENGLISH_PHILIPPINES"
                    SL = &HD
                Case "SUBLANG_FRENCH"
                    SL = &H1
                Case "SUBLANG_FRENCH_BELGIAN"
                    SL = &H2
                Case "SUBLANG_FRENCH_CANADIAN"
                    SL = &H3
                Case "SUBLANG_FRENCH_SWISS"
                    SL = &H4
                Case "SUBLANG_FRENCH_LUXEMBOURG"
                    SL = &H5
                Case "SUBLANG_FRENCH_MONACO"
                    SL = &H6
                Case "SUBLANG_GERMAN"
                    SL = &H1
                Case "SUBLANG_GERMAN_SWISS"
                    SL = &H2
                Case "SUBLANG_GERMAN_AUSTRIAN"
                    SL = &H3
                Case "SUBLANG_GERMAN_LUXEMBOURG"
                    SL = &H4
                Case "SUBLANG_GERMAN_LIECHTENSTEIN"
                    SL = &H5
                Case "SUBLANG_ITALIAN"
                    SL = &H1
                Case "SUBLANG_ITALIAN_SWISS"
                    SL = &H2
                ' Both Kashmiri names give 2, so the combined result cannot tell these two apart.
                Case "SUBLANG_KASHMIRI_SASIA"
                    SL = &H2
                Case "SUBLANG_KASHMIRI_INDIA"
                    SL = &H2
                Case "SUBLANG_KOREAN"
                    SL = &H1
                Case "SUBLANG_LITHUANIAN"
                    SL = &H1
                Case "SUBLANG_MALAY_MALAYSIA"
                    SL = &H1
                Case "SUBLANG_MALAY_BRUNEI_DARUSSALAM"
                    SL = &H2
                Case "SUBLANG_NEPALI_INDIA"
                    SL = &H2
                Case "SUBLANG_NORWEGIAN_BOKMAL"
                    SL = &H1
                Case "SUBLANG_NORWEGIAN_NYNORSK"
                    SL = &H2
                ' The plain Portuguese name gives 2 while the Brazilian one gives 1; in this
                ' language the numbering is reversed compared with most others in this table.
                Case "SUBLANG_PORTUGUESE"
                    SL = &H2
                Case "SUBLANG_PORTUGUESE_BRAZILIAN"
                    SL = &H1
                Case "SUBLANG_SERBIAN_LATIN"
                    SL = &H2
                Case "SUBLANG_SERBIAN_CYRILLIC"
                    SL = &H3
                Case "SUBLANG_SPANISH"
                    SL = &H1
                Case "SUBLANG_SPANISH_MEXICAN"
                    SL = &H2
                Case "SUBLANG_SPANISH_MODERN"
                    SL = &H3
                Case "SUBLANG_SPANISH_GUATEMALA"
                    SL = &H4
                Case "SUBLANG_SPANISH_COSTA_RICA"
                    SL = &H5
                Case "SUBLANG_SPANISH_PANAMA"
                    SL = &H6
                Case "SUBLANG_SPANISH_DOMINICAN_REPUBLIC"
                    SL = &H7
                Case "SUBLANG_SPANISH_VENEZUELA"
                    SL = &H8
                Case "SUBLANG_SPANISH_COLOMBIA"
                    SL = &H9
                Case "SUBLANG_SPANISH_PERU"
                    SL = &HA
                Case "SUBLANG_SPANISH_ARGENTINA"
                    SL = &HB
                Case "SUBLANG_SPANISH_ECUADOR"
                    SL = &HC
                Case "SUBLANG_SPANISH_CHILE"
                    SL = &HD
                Case "SUBLANG_SPANISH_URUGUAY"
                    SL = &HE
                Case "SUBLANG_SPANISH_PARAGUAY"
                    SL = &HF
                Case "SUBLANG_SPANISH_BOLIVIA"
                    SL = &H10
                Case "SUBLANG_SPANISH_EL_SALVADOR"
                    SL = &H11
                Case "SUBLANG_SPANISH_HONDURAS"
                    SL = &H12
                Case "SUBLANG_SPANISH_NICARAGUA"
                    SL = &H13
                Case "SUBLANG_SPANISH_PUERTO_RICO"
                    SL = &H14
                Case "SUBLANG_SWEDISH"
                    SL = &H1
                Case "SUBLANG_SWEDISH_FINLAND"
                    SL = &H2
                Case "SUBLANG_URDU_PAKISTAN"
                    SL = &H1
                Case "SUBLANG_URDU_INDIA"
                    SL = &H2
                Case "SUBLANG_UZBEK_LATIN"
                    SL = &H1
                Case "SUBLANG_UZBEK_CYRILLIC"
                    SL = &H2
                ' An unknown sublanguage name becomes 0, the same value as SUBLANG_NEUTRAL.
                Case Else
                    SL = 0
            End Select
        End If
        ' Packs the two parts into one number. Example: LANG_ENGLISH (9) with SUBLANG_ENGLISH_UK
        ' (2) gives 2 * 1024 + 9 = 2057, which is &H809. LANG_NEUTRAL with SUBLANG_NEUTRAL gives
        ' 0.
        LcidForLangSubLang = SL * 1024 + L
    End Function

    ''' <summary>
    ''' Inverse of LcidForLangSubLang. It splits Lcid into its language and sublanguage parts and
    ''' writes one name for each into the ByRef arguments, overwriting whatever the caller passed
    ''' in.
    ''' </summary>
    Public Sub LangSubLangForLcid(Lcid As Integer, ByRef Lang As String, ByRef SubLang As String)

        ' The low ten bits hold the language. Example: 2057 And &H3FF = 9.
        Dim L As Integer = Lcid And &H3FF
        ' Integer division by 1024 drops the low ten bits and keeps everything above them.
        ' Example: 2057 \ 1024 = 2. No upper mask is applied, so any bits above the sublanguage
        ' field make SL larger than every case listed below.
        Dim SL As Integer = Lcid \ 1024

        ' Same number-to-name pairs as the forward table, so a language number produced by
        ' LcidForLangSubLang from a name comes back as that name, except for the shared &H1A.
        Select Case L
            Case &H0
                Lang = "LANG_NEUTRAL"
            Case &H7F
                Lang = "LANG_INVARIANT"
            Case &H36
                Lang = "LANG_AFRIKAANS"
            Case &H1C
                Lang = "LANG_ALBANIAN"
            Case &H1
                Lang = "LANG_ARABIC"
            Case &H2B
                Lang = "LANG_ARMENIAN"
            Case &H4D
                Lang = "LANG_ASSAMESE"
            Case &H2C
                Lang = "LANG_AZERI"
            Case &H2D
                Lang = "LANG_BASQUE"
            Case &H23
                Lang = "LANG_BELARUSIAN"
            Case &H45
                Lang = "LANG_BENGALI"
            Case &H2
                Lang = "LANG_BULGARIAN"
            Case &H3
                Lang = "LANG_CATALAN"
            Case &H4
                Lang = "LANG_CHINESE"
            ' &H1A is reported as LANG_CROATIAN, even when the number was built from LANG_SERBIAN.
            Case &H1A
                Lang = "LANG_CROATIAN"
            Case &H5
                Lang = "LANG_CZECH"
            Case &H6
                Lang = "LANG_DANISH"
            Case &H65
                Lang = "LANG_DIVEHI"
            Case &H13
                Lang = "LANG_DUTCH"
            Case &H9
                Lang = "LANG_ENGLISH"
            Case &H25
                Lang = "LANG_ESTONIAN"
            Case &H38
                Lang = "LANG_FAEROESE"
            Case &H29
                Lang = "LANG_FARSI"
            Case &HB
                Lang = "LANG_FINNISH"
            Case &HC
                Lang = "LANG_FRENCH"
            Case &H56
                Lang = "LANG_GALICIAN"
            Case &H37
                Lang = "LANG_GEORGIAN"
            Case &H7
                Lang = "LANG_GERMAN"
            Case &H8
                Lang = "LANG_GREEK"
            Case &H47
                Lang = "LANG_GUJARATI"
            Case &HD
                Lang = "LANG_HEBREW"
            Case &H39
                Lang = "LANG_HINDI"
            Case &HE
                Lang = "LANG_HUNGARIAN"
            Case &HF
                Lang = "LANG_ICELANDIC"
            Case &H21
                Lang = "LANG_INDONESIAN"
            Case &H10
                Lang = "LANG_ITALIAN"
            Case &H11
                Lang = "LANG_JAPANESE"
            Case &H4B
                Lang = "LANG_KANNADA"
            Case &H60
                Lang = "LANG_KASHMIRI"
            Case &H3F
                Lang = "LANG_KAZAK"
            Case &H57
                Lang = "LANG_KONKANI"
            Case &H12
                Lang = "LANG_KOREAN"
            Case &H40
                Lang = "LANG_KYRGYZ"
            Case &H26
                Lang = "LANG_LATVIAN"
            Case &H27
                Lang = "LANG_LITHUANIAN"
            Case &H2F
                Lang = "LANG_MACEDONIAN"
            Case &H3E
                Lang = "LANG_MALAY"
            Case &H4C
                Lang = "LANG_MALAYALAM"
            Case &H58
                Lang = "LANG_MANIPURI"
            Case &H4E
                Lang = "LANG_MARATHI"
            Case &H50
                Lang = "LANG_MONGOLIAN"
            Case &H61
                Lang = "LANG_NEPALI"
            Case &H14
                Lang = "LANG_NORWEGIAN"
            Case &H48
                Lang = "LANG_ORIYA"
            Case &H15
                Lang = "LANG_POLISH"
            Case &H16
                Lang = "LANG_PORTUGUESE"
            Case &H46
                Lang = "LANG_PUNJABI"
            Case &H18
                Lang = "LANG_ROMANIAN"
            Case &H19
                Lang = "LANG_RUSSIAN"
            Case &H4F
                Lang = "LANG_SANSKRIT"
            Case &H59
                Lang = "LANG_SINDHI"
            Case &H1B
                Lang = "LANG_SLOVAK"
            Case &H24
                Lang = "LANG_SLOVENIAN"
            Case &HA
                Lang = "LANG_SPANISH"
            Case &H41
                Lang = "LANG_SWAHILI"
            Case &H1D
                Lang = "LANG_SWEDISH"
            Case &H5A
                Lang = "LANG_SYRIAC"
            Case &H49
                Lang = "LANG_TAMIL"
            Case &H44
                Lang = "LANG_TATAR"
            Case &H4A
                Lang = "LANG_TELUGU"
            Case &H1E
                Lang = "LANG_THAI"
            Case &H1F
                Lang = "LANG_TURKISH"
            Case &H22
                Lang = "LANG_UKRAINIAN"
            Case &H20
                Lang = "LANG_URDU"
            Case &H43
                Lang = "LANG_UZBEK"
            Case &H2A
                Lang = "LANG_VIETNAMESE"
            ' An unlisted language number yields no name; Lang is set to an empty string.
            Case Else
                Lang = ""
        End Select

        ' Only the number is known here, so each value gets one fixed name whatever the language.
        ' Example: English UK, 2057, splits into SL = 2, which becomes SUBLANG_SYS_DEFAULT. That
        ' name converts back to 2 in LcidForLangSubLang, so the number survives a round trip even
        ' though the name changes.
        Select Case SL
            Case &H0
                SubLang = "SUBLANG_NEUTRAL"
            Case &H1
                SubLang = "SUBLANG_DEFAULT"
            Case &H2
                SubLang = "SUBLANG_SYS_DEFAULT"
            ' Values 3 through &H10 are named after Arabic regions for every language. Example: 3
            ' * 1024 + 9 = 3081 gives SUBLANG_ARABIC_EGYPT, which the forward table turns back
            ' into 3.
            Case &H3
                SubLang = "SUBLANG_ARABIC_EGYPT"
            Case &H4
                SubLang = "SUBLANG_ARABIC_LIBYA"
            Case &H5
                SubLang = "SUBLANG_ARABIC_ALGERIA"
            Case &H6
                SubLang = "SUBLANG_ARABIC_MOROCCO"
            Case &H7
                SubLang = "SUBLANG_ARABIC_TUNISIA"
            Case &H8
                SubLang = "SUBLANG_ARABIC_OMAN"
            Case &H9
                SubLang = "SUBLANG_ARABIC_YEMEN"
            Case &HA
                SubLang = "SUBLANG_ARABIC_SYRIA"
            Case &HB
                SubLang = "SUBLANG_ARABIC_JORDAN"
            Case &HC
                SubLang = "SUBLANG_ARABIC_LEBANON"
            Case &HD
                SubLang = "SUBLANG_ARABIC_KUWAIT"
            Case &HE
                SubLang = "SUBLANG_ARABIC_UAE"
            Case &HF
                SubLang = "SUBLANG_ARABIC_BAHRAIN"
            Case &H10
                SubLang = "SUBLANG_ARABIC_QATAR"
            ' Values &H11 through &H14 are named after Spanish regions, which are the only
            ' forward-table names with numbers this high.
            Case &H11
                SubLang = "SUBLANG_SPANISH_EL_SALVADOR"
            Case &H12
                SubLang = "SUBLANG_SPANISH_HONDURAS"
            Case &H13
                SubLang = "SUBLANG_SPANISH_NICARAGUA"
            Case &H14
                SubLang = "SUBLANG_SPANISH_PUERTO_RICO"
            ' Anything above &H14 is reported as SUBLANG_NEUTRAL. That includes identifiers
            ' carrying bits above the sublanguage field, since SL is not masked. Converting the
            ' name back gives 0, so the original sublanguage number is not kept.
            Case Else
                SubLang = "SUBLANG_NEUTRAL"
        End Select
    End Sub
End Module
