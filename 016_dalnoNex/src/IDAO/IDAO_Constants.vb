' Declares the integer enumerations this namespace uses, among them DataTypeEnum, which Criteria
' reads to choose between date, number and text comparison. It also holds a LanguageConstants
' class that maps language codes to settings strings. The enumerations hold only values, and the
' single method, EnumToString, is a lookup with no shared state. Bit-valued enums are combined
' with Or and tested with And, while plain codes such as the option numbers are used one at a
' time.
Namespace IDAO
    ''' <summary>
    ''' Matches DaoShim.Constants name for name and value for value, plus RelationAttributeEnum;
    ''' being separate types, the two pass values only through integer conversion.
    ''' </summary>
    Public Class IDAO_Constants

        Public Enum ABX_DB_TYPE As Integer
            db_MS_Jet = 0
            db_MS_Net = 1
        End Enum

        ''' <summary>
        ''' The two values are distinct bits, so both can be requested at once: 1 Or 8 gives 9.
        ''' </summary>
        Public Enum ABX_IDLE_ENUM As Integer
            dbFreeLocks = 1
            dbRefreshCache = 8
        End Enum

        ''' <summary>
        ''' These are plain codes: 58 Or 61 gives 63, which is dbLockDelay, so Or-ing two yields a
        ''' different option.
        ''' </summary>
        Public Enum ABX_SETOPTION_ENUM As Integer
            dbExclusiveAsyncDelay = 60
            dbFlushTransactionTimeout = 66
            dbImplicitCommitSync = 59
            dbLockDelay = 63
            dbLockRetry = 57
            dbMaxBufferSize = 8
            dbMaxLocksPerFile = 62
            dbPageTimeout = 6
            dbRecycleLVs = 65
            dbSharedAsyncDelay = 61
            dbUserCommitSync = 58
        End Enum

        ''' <summary>
        ''' Criteria treats dbDate and dbTime as dates, and dbByte, dbInteger, dbLong, dbBigInt,
        ''' dbSingle, dbDouble, dbFloat, dbCurrency, dbDecimal and dbNumeric as numbers. Every other
        ''' member is treated as text, and dbTypeNotSet (-1) makes it infer the kind.
        ''' </summary>
        Public Enum DataTypeEnum As Integer
            dbTypeNotSet = -1
            dbBigInt = 16
            dbBinary = 9
            dbBoolean = 1
            dbByte = 2
            dbChar = 18
            dbCurrency = 5
            dbDate = 8
            dbDecimal = 20
            dbDouble = 7
            dbFloat = 21
            dbGUID = 15
            dbInteger = 3
            dbLong = 4
            dbLongBinary = 11
            dbMemo = 12
            dbNumeric = 19
            dbSingle = 6
            dbText = 10
            dbTime = 22
            dbTimeStamp = 23
            dbVarBinary = 17
        End Enum


        Public Enum DatabaseTypeEnum As Integer
            ''' <summary>
            ''' At -1 every bit is set, so dbSameAsSourceDb Or dbVersion40 is still -1, and an And
            ''' test against any single bit succeeds.
            ''' </summary>
            dbSameAsSourceDb = -1
            dbDecrypt = 4
            dbEncrypt = 2
            dbVersion10 = 1
            dbVersion11 = 8
            dbVersion20 = 16
            dbVersion30 = 32
            dbVersion40 = 64
        End Enum

        Public Enum EditModeEnum As Integer
            dbEditNone = 0
            dbEditInProgress = 1
            dbEditAdd = 2
        End Enum

        ''' <summary>
        ''' Two members hold 1, so converting 1 back to a name with ToString gives only one of
        ''' dbDescending and dbFixedField.
        ''' </summary>
        Public Enum FieldAttributeEnum As Integer
            dbAutoIncrField = 16
            dbDescending = 1
            dbFixedField = 1
            dbHyperlinkField = 32768
            dbSystemField = 8192
            dbUpdatableField = 32
            dbVariableField = 2
        End Enum

        Public Enum LockTypeEnum As Integer
            dbOptimistic = 3
            dbOptimisticBatch = 5
            dbOptimisticValue = 1
            dbPessimistic = 2
        End Enum

        ''' <summary>
        ''' dbParamInputOutput (3) is numerically dbParamInput Or dbParamOutput.
        ''' </summary>
        Public Enum ParameterDirectionEnum As Integer
            dbParamInput = 1
            dbParamInputOutput = 3
            dbParamOutput = 2
            dbParamReturnValue = 4
        End Enum

        ''' <summary>
        ''' There is one bit per member except dbNotSet (0): dbDenyWrite Or dbSeeChanges is 513, and
        ''' (513 And dbSeeChanges) &lt;&gt; 0 detects the second.
        ''' </summary>
        Public Enum RecordsetOptionEnum As Integer
            dbNotSet = 0
            dbDenyWrite = 1
            dbDenyRead = 2
            dbReadOnly = 4
            dbAppendOnly = 8
            dbInconsistent = 16
            dbConsistent = 32
            dbSQLPassThrough = 64
            dbFailOnError = 128
            dbForwardOnly = 256
            dbSeeChanges = 512
            dbRunAsync = 1024
            dbExecDirect = 2048
        End Enum

        Public Enum RecordsetTypeEnum As Integer
            dbNotSet = 0
            dbOpenTable = 1
            dbOpenDynaset = 2
            dbOpenSnapshot = 4
            dbOpenForwardOnly = 8
            dbOpenDynamic = 16
        End Enum

        ''' <summary>
        ''' These are bit flags from 1 up to 2^25. dbRelationUnique Or dbRelationUpdateCascade Or
        ''' dbRelationDeleteCascade is 1 + 256 + 4096 = 4353, and dbRelationLeft and dbRelationRight
        ''' are 2^24 and 2^25.
        ''' </summary>
        Public Enum RelationAttributeEnum As Integer
            dbRelationUnique = 1
            dbRelationDontEnforce = 2
            dbRelationInherited = 4
            dbRelationUpdateCascade = 256
            dbRelationDeleteCascade = 4096
            dbRelationLeft = 16777216
            dbRelationRight = 33554432
        End Enum

        Public Enum TableDefAttributeEnum As Integer
            dbHiddenObject = 1
            ''' <summary>
            ''' This hex literal is a negative Integer in VB (the sign bit plus the 2 bit), so a
            ''' sign-based test such as (x And dbSystemObject) &gt; 0 fails; compare the And result
            ''' with dbSystemObject.
            ''' </summary>
            dbSystemObject = &H80000002
        End Enum

    End Class

    ''' <summary>
    ''' Same members and strings as dalnoNex.DaoShim.LanguageConstants, but a separate type, so keep
    ''' the two in step.
    ''' </summary>
    Public Class LanguageConstants
        ''' <summary>
        ''' Codes 0 to 20, in the same order as the constants below; EnumToString's Select Case, not
        ''' the order, ties each code to its string.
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
        ''' Semicolon-led LANGID, CP and COUNTRY settings, ready to be appended to other settings
        ''' text; every one has COUNTRY=0.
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
        ''' Same text as dbLangSwedFin, so codes 13 and 18 yield equal strings from EnumToString.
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
        ''' An unqualified name in a Return is the String constant and the qualified one in the Case
        ''' is the enum member, so each line pairs a code with its string by name.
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
                ' Only an integer outside 0 to 20, such as one cast from 25, gets here. The assert
                ' fires only where DEBUG is defined, and the empty string is returned either way.
                Case Else
                    Debug.Assert(False)
                    Return ""
            End Select
        End Function
    End Class
End Namespace
