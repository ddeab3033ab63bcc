' Gives each of 21 languages an integer code and a settings string, and EnumToString turns a code
' into its string. The codes and the strings are declared apart under the same names and meet only
' in EnumToString's Select Case. Adding a language therefore takes a member, a constant and a
' Case, kept in step by hand.
Namespace DaoShim
    Public Class LanguageConstants

        ''' <summary>
        ''' Numbered 0 to 20 without gaps; EnumToString matches on the number, so renumbering would
        ''' make a code saved earlier map to a different string.
        ''' </summary>
        Public Enum ABX_DB_LANGUAGE_ENUM As Integer
            dbLangArabic = 0
            dbLangChineseSimplified = 1
            dbLangChineseTraditional = 2
            dbLangCyrillic = 3
            dbLangCzech = 4
            dbLangDutch = 5
            dbLangGeneral = 6
            dbLangGreek = 7
            dbLangHebrew = 8
            dbLangHungarian = 9
            dbLangIcelandic = 10
            dbLangJapanese = 11
            dbLangKorean = 12
            dbLangNordic = 13
            dbLangNorwDan = 14
            dbLangPolish = 15
            dbLangSlovenian = 16
            dbLangSpanish = 17
            dbLangSwedFin = 18
            dbLangThai = 19
            dbLangTurkish = 20
        End Enum

        ''' <summary>
        ''' Each is a semicolon-led run of LANGID, CP and COUNTRY settings, so it can be appended
        ''' straight after other settings text; COUNTRY is 0 in all of them.
        ''' </summary>
        Public Const dbLangArabic As String = ";LANGID=0x0401;CP=1256;COUNTRY=0"
        Public Const dbLangChineseSimplified As String = ";LANGID=0x0804;CP=936;COUNTRY=0"
        Public Const dbLangChineseTraditional As String = ";LANGID=0x0404;CP=950;COUNTRY=0"
        Public Const dbLangCyrillic As String = ";LANGID=0x0419;CP=1251;COUNTRY=0"
        Public Const dbLangCzech As String = ";LANGID=0x0405;CP=1250;COUNTRY=0"
        Public Const dbLangDutch As String = ";LANGID=0x0413;CP=1252;COUNTRY=0"
        Public Const dbLangGeneral As String = ";LANGID=0x0409;CP=1252;COUNTRY=0"
        Public Const dbLangGreek As String = ";LANGID=0x0408;CP=1253;COUNTRY=0"
        Public Const dbLangHebrew As String = ";LANGID=0x040D;CP=1255;COUNTRY=0"
        Public Const dbLangHungarian As String = ";LANGID=0x040E;CP=1250;COUNTRY=0"
        Public Const dbLangIcelandic As String = ";LANGID=0x040F;CP=1252;COUNTRY=0"
        Public Const dbLangJapanese As String = ";LANGID=0x0411;CP=932;COUNTRY=0"
        Public Const dbLangKorean As String = ";LANGID=0x0412;CP=949;COUNTRY=0"
        ''' <summary>
        ''' Identical to dbLangSwedFin, so EnumToString returns the same text for codes 13 and 18,
        ''' and the text alone can't say which was chosen.
        ''' </summary>
        Public Const dbLangNordic As String = ";LANGID=0x041D;CP=1252;COUNTRY=0"
        Public Const dbLangNorwDan As String = ";LANGID=0x0406;CP=1252;COUNTRY=0"
        Public Const dbLangPolish As String = ";LANGID=0x0415;CP=1250;COUNTRY=0"
        Public Const dbLangSlovenian As String = ";LANGID=0x0424;CP=1250;COUNTRY=0"
        Public Const dbLangSpanish As String = ";LANGID=0x040A;CP=1252;COUNTRY=0"
        Public Const dbLangSwedFin As String = ";LANGID=0x041D;CP=1252;COUNTRY=0"
        Public Const dbLangThai As String = ";LANGID=0x041E;CP=874;COUNTRY=0"
        Public Const dbLangTurkish As String = ";LANGID=0x041F;CP=1254;COUNTRY=0"


        ''' <summary>
        ''' Inside the class a bare name such as dbLangArabic means the String constant, while the
        ''' enum member needs its ABX_DB_LANGUAGE_ENUM prefix; each Case uses one of each to pair a
        ''' code with its string.
        ''' </summary>
        Public Shared Function EnumToString(ByVal peEnum As ABX_DB_LANGUAGE_ENUM) As String
            Select Case peEnum
                Case ABX_DB_LANGUAGE_ENUM.dbLangArabic : Return dbLangArabic
                Case ABX_DB_LANGUAGE_ENUM.dbLangChineseSimplified : Return dbLangChineseSimplified
                Case ABX_DB_LANGUAGE_ENUM.dbLangChineseTraditional : Return dbLangChineseTraditional
                Case ABX_DB_LANGUAGE_ENUM.dbLangCyrillic : Return dbLangCyrillic
                Case ABX_DB_LANGUAGE_ENUM.dbLangCzech : Return dbLangCzech
                Case ABX_DB_LANGUAGE_ENUM.dbLangDutch : Return dbLangDutch
                Case ABX_DB_LANGUAGE_ENUM.dbLangGeneral : Return dbLangGeneral
                Case ABX_DB_LANGUAGE_ENUM.dbLangGreek : Return dbLangGreek
                Case ABX_DB_LANGUAGE_ENUM.dbLangHebrew : Return dbLangHebrew
                Case ABX_DB_LANGUAGE_ENUM.dbLangHungarian : Return dbLangHungarian
                Case ABX_DB_LANGUAGE_ENUM.dbLangIcelandic : Return dbLangIcelandic
                Case ABX_DB_LANGUAGE_ENUM.dbLangJapanese : Return dbLangJapanese
                Case ABX_DB_LANGUAGE_ENUM.dbLangKorean : Return dbLangKorean
                Case ABX_DB_LANGUAGE_ENUM.dbLangNordic : Return dbLangNordic
                Case ABX_DB_LANGUAGE_ENUM.dbLangNorwDan : Return dbLangNorwDan
                Case ABX_DB_LANGUAGE_ENUM.dbLangPolish : Return dbLangPolish
                Case ABX_DB_LANGUAGE_ENUM.dbLangSlovenian : Return dbLangSlovenian
                Case ABX_DB_LANGUAGE_ENUM.dbLangSpanish : Return dbLangSpanish
                Case ABX_DB_LANGUAGE_ENUM.dbLangSwedFin : Return dbLangSwedFin
                Case ABX_DB_LANGUAGE_ENUM.dbLangThai : Return dbLangThai
                Case ABX_DB_LANGUAGE_ENUM.dbLangTurkish : Return dbLangTurkish
                ' Reached only by an integer outside 0 to 20, for instance CType(21,
                ' ABX_DB_LANGUAGE_ENUM), because VB doesn't check enum conversions. Debug.Assert
                ' runs only in builds with DEBUG defined, and every build then returns an empty
                ' string.
                Case Else
                    Debug.Assert(False)
                    Return ""
            End Select
        End Function
    End Class
End Namespace
