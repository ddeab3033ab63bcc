' Shared string and file-name helpers: they bracket SQL names, quote text, split file names and
' paths, find the first of several characters, read delimited tokens, trim commas, and check names
' against the file system. No state is kept between calls. Each Try block rethrows a failure as a
' plain Exception whose message starts with "Error in" and the method name, so the original
' exception type is lost and nested calls stack their prefixes. InstrTblFnL relies on MinValFnL
' and ParseStringFnS on MaxValFnL. FileNameValidFnB chains InstrTblFnL, FileNameExtractFnS and
' PathValidFnB, and PathValidFnB in turn calls PathAppendBackslashFnS.
Imports System.Runtime.InteropServices
Imports dalnoNex.Library.belleLia_Constants

Namespace dalnoNex.Library
''' <summary>
''' AutoDual has COM generate a dual class interface from the public members, so COM clients bind to
''' their layout; changing public signatures or their order changes that interface.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CAx0

    ' ****************************************************************************************
    ' Method Name: AddBrackets
    ' Method Type: Sub
    ' Method Parameters:
    '
    ' Purpose: Adds brackets around a string that is to be interpreted as a field name
    '
    ' Date Created: 1995-10-07
    '
    ' Date Modified: 2000-10-10
    '
    ' Revision History: 
    '
    ' 1996-03-04     Moved from string module
    ' 
    ' ****************************************************************************************
    Public Shared Sub AddBrackets(ByRef prsName As String)

        Try

            ' Only a non-empty name with no "[" anywhere is changed. Each dot splits a qualified
            ' name into separately bracketed parts, so "Tbl.Col" becomes "[Tbl].[Col]", while
            ' "[Tbl].Col" is returned untouched.
            If InStr(prsName, "[") = 0 And Len(prsName) > 0 Then
                prsName = "[" + Replace(prsName, ".", "].[") + "]"
            End If

        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Function form of AddBrackets: psName is ByVal, so only this local copy is bracketed and the
    ''' caller's variable keeps its text. A failure inside AddBrackets arrives already wrapped, so
    ''' the message names both methods.
    ''' </summary>
    Public Shared Function AddBracketsFnS(ByVal psName As String) As String

        Try
            AddBrackets(psName)
            Return psName
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function

    ' ****************************************************************************************
    ' Method Name: AddBracketsToListFnS
    ' Method Type: String
    ' Method Parameters:
    '
    ' Purpose: Add brackets to a comma separated list of names. If the list already contains
    '          any brackets then it is meant to be raw Access SQL and nothing is done with it.
    '
    ' Date Created: 1996-07-31
    '
    ' Date Modified: 1998-06-24
    '
    ' Revision History: 1997-04-11
    '                               Split CleanName functionality into individual functions
    ' 
    ' ****************************************************************************************
    Public Shared Function AddBracketsToListFnS(ByVal psList As String) As String

        Try
            ' A single "[" anywhere makes the whole list pass through unchanged. Otherwise each
            ' comma becomes "],[" and spaces stay inside the brackets, so "a, b" yields "[a],[ b]"
            ' and an empty list yields "" rather than "[]".
            If InStr(psList, "[") > 0 Then
                Return psList
            Else
                If Len(psList) > 0 Then
                    Return ("[" & Replace(psList, ",", "],[") & "]")
                Else
                    Return ("")
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function

    ' ****************************************************************************************
    ' Method Name: AddSingleQuotesFnS
    ' Method Type: String
    ' Method Parameters:
    '
    ' Purpose: Add Single Quotes
    '
    ' Date Created: 1997-10-08
    '
    ' Date Modified: 1998-06-24
    '
    ' ****************************************************************************************
    Public Shared Function AddSingleQuotesFnS(ByVal psString As String) As String

        Try
            Return ("'" + psString + "'")
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function

    ' ****************************************************************************************
    Public Shared Function ExtractExtension(ByVal pvsFileName As String) As String
        Try
            Dim lX As Integer

            ' InStrRev finds the last dot anywhere in the string, folder part included, so
            ' "a.b.txt" gives "txt". A name ending in a dot, or with no dot at all, gives an empty
            ' string.
            lX = InStrRev(pvsFileName, ".")
            If lX = 0 Then
                Return ""
            Else
                Return Mid(pvsFileName, lX + 1)
            End If

        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Function

    ' ****************************************************************************************
    ' Method Name: FileNameOnlyFnS
    ' Method Type: String
    ' Method Parameters:
    '
    ' Purpose: Extract file name and Extension
    '
    ' Date Created: 1996-02-06
    '
    ' Date Modified: 1996-02-13
    '
    ' ****************************************************************************************
    Public Shared Function FileNameOnlyFnS(ByVal pvsFileName As String, Optional ByRef prsExtension As String = "") As String

        Try
            Dim lX As Integer

            ' Splits at the last dot, so "report.v1.csv" returns "report.v1" and sets prsExtension
            ' to "csv". With no dot the full name comes back and the extension is cleared, so a
            ' value passed in never survives. Any path part stays in the returned name.
            lX = InStrRev(pvsFileName, ".")
            If lX = 0 Then
                prsExtension = ""
                Return (pvsFileName)
            Else
                prsExtension = Mid(pvsFileName, lX + 1)
                Return (Left(pvsFileName, lX - 1))
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function

    ' ****************************************************************************************
    Public Shared Function FileNameExtractFnS(ByVal pvsFullName As String, Optional ByRef prsPath As String = gs_Empty) As String

        Dim liX As Integer


        Try
            ' Splits at the last backslash: "C:\a\b.txt" puts "C:\a\" (backslash kept) into
            ' prsPath and returns "b.txt". With no backslash, prsPath is empty and the whole text
            ' is returned.
            liX = InStrRev(pvsFullName, gs_BackSlash)
            ' A trailing backslash marks the last part as a folder. For "C:\a\b\" the search
            ' restarts before position 7 and finds 5, the trailing backslash is dropped, and the
            ' result is "b" with prsPath "C:\a\".
            If liX = Len(pvsFullName) Then
                liX = InStrRev(pvsFullName, gs_BackSlash, liX - 1)
                pvsFullName = Left(pvsFullName, Len(pvsFullName) - 1)
            End If
            prsPath = Left(pvsFullName, liX)
            Return (Mid(pvsFullName, liX + 1))
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function

    ' ****************************************************************************************
    ' Method Name: InstrTblFnL
    ' Method Type: Long
    ' Method Parameters:
    '     ByVal plStart As Long - variable describing  
    '     ByVal psSource As String - variable describing  
    '     ByVal psTable As String - variable describing  
    '     Optional ByVal pbCaseSensitive As Boolean = True - boolean defining case sensitivity for the search, Default=True
    ' Purpose: Replaces Microsoft InStr  by checking a string for every
    '    characters from a given string instead of only one character.
    ' Date Created: Sometime in 1995
    ' Date Modified: 1996-05-20
    ' 
    ' ****************************************************************************************
    Public Shared Function InstrTblFnL(ByVal plStart As Integer, ByVal psSource As String, ByVal psTable As String, Optional ByVal pbCaseSensitive As Boolean = True) As Integer

        Dim lrCompare As CompareMethod
        Dim liElt As Integer, liLenTable As Integer, liLenSource As Integer
        Dim liPos As Integer, liPosNext As Integer
        Try
            liLenSource = Len(psSource)
            ' liPosNext starts one past the end as a sentinel that any real match is smaller than.
            ' If it is still above the length afterwards, nothing matched and 0 is returned; an
            ' empty source or table skips the search and ends the same way.
            liPosNext = liLenSource + 1

            liLenTable = Len(psTable)
            If liLenSource > 0 And liLenTable > 0 Then
                If pbCaseSensitive Then
                    lrCompare = CompareMethod.Binary
                Else
                    lrCompare = CompareMethod.Text
                End If
                If plStart < 1 Then
                    plStart = 1
                End If
                ' Each character of psTable is searched for separately from plStart, and the
                ' smallest hit is kept. So InstrTblFnL(1, "a*b?c", "?*") returns 2 for "*" rather
                ' than 4 for "?". A start below 1 is raised to 1, a start past the end finds
                ' nothing, and Text compare ignores case.
                For liElt = 1 To liLenTable
                    liPos = InStr(plStart, psSource, Mid(psTable, liElt, 1), lrCompare)
                    If liPos > 0 Then
                        liPosNext = MinValFnL(liPosNext, liPos)
                    End If
                Next
            End If

            If liPosNext > liLenSource Then
                liPosNext = 0
            End If

            Return liPosNext
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function

    ' ****************************************************************************************
    Public Shared Function MaxValFnI(ByVal piX As Short, ByVal piY As Short) As Short

        Try
            If piX > piY Then
                Return piX
            Else
                Return piY
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function

    ' ****************************************************************************************
    Public Shared Function MaxValFnL(ByVal plX As Integer, ByVal plY As Integer) As Integer

        Try
            ' ParseStringFnS uses this to raise a cursor below 1 to 1.
            If plX > plY Then
                Return plX
            Else
                Return plY
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function

    ' ****************************************************************************************
    Public Shared Function MinValFnL(ByVal plX As Integer, ByVal plY As Integer) As Integer

        Try
            ' InstrTblFnL uses this to keep the earliest match position.
            If plX < plY Then
                Return plX
            Else
                Return plY
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function


    ' ****************************************************************************************
    Public Shared Function ParseStringFnS(ByRef prlPsCsr As Integer, ByRef prsSrhStrg As String, Optional ByRef prsDelim As String = ",") As String

        Dim liIChr As Integer

        Try
            ' The cursor is a 1-based position; zero or negative values start at the first
            ' character, and the delimiter search is case-sensitive.
            prlPsCsr = MaxValFnL(prlPsCsr, 1)
            liIChr = InStr(prlPsCsr, prsSrhStrg, prsDelim, CompareMethod.Binary)
            If liIChr > 0 Then
                ' The token runs from the cursor up to the delimiter, and the cursor then moves
                ' past the whole delimiter, which may be longer than one character. With "ab,cd"
                ' and cursor 1 the result is "ab" and the cursor becomes 4.
                ParseStringFnS = Mid(prsSrhStrg, prlPsCsr, liIChr - prlPsCsr)
                liIChr += Len(prsDelim)
            Else
                ParseStringFnS = Mid(prsSrhStrg, prlPsCsr)
            End If
            ' With no further delimiter, the rest of the text is returned and the cursor becomes
            ' 0, which tells the caller the last token was read. Passing 0 back in starts over at
            ' position 1, and a cursor past the end returns "" and 0.
            prlPsCsr = liIChr
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function

    ' ****************************************************************************************
    Public Shared Function StringInCommaListFnB(ByVal psSource As String, ByVal psSearch As String) As Boolean

        Try
            If Len(psSearch) > 0 Then
                ' Both sides are wrapped in commas and upper-cased, so only whole items match, in
                ' any case. "cd" is found in "AB,CD" but "B" is not, and "AB, CD" misses "CD"
                ' because of the space. An empty search is always False.
                Return (InStr("," & UCase(psSource) & ",", "," & UCase(psSearch) & ",") <> 0)
            Else
                Return (False)
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function

    ' ****************************************************************************************
    Public Shared Sub TrimCommas(ByRef prsText As String, Optional ByVal pviTrimCommasOption As belleLia_Constants.FileReadTrimCommas = belleLia_Constants.FileReadTrimCommas.fr_TrimCommas_LeftRight)

        Dim liX As Integer

        Try
            'Trim trailing commas
            If pviTrimCommasOption = belleLia_Constants.FileReadTrimCommas.fr_TrimCommas_Right Or pviTrimCommasOption = belleLia_Constants.FileReadTrimCommas.fr_TrimCommas_LeftRight Then
                ' Counting starts from the length after RTrim, so trailing spaces go along with
                ' trailing commas: "a,b,, " becomes "a,b". Scanning stops at the first non-comma,
                ' so "a, ," keeps "a, ", and text made only of commas becomes empty.
                liX = Len(RTrim(prsText))
                While liX >= 1
                    If Mid(prsText, liX, 1) <> gs_Comma Then
                        Exit While
                    End If
                    liX -= 1
                End While
                prsText = Left(prsText, liX)
            End If

            'Trim leading commas
            If pviTrimCommasOption = belleLia_Constants.FileReadTrimCommas.fr_TrimCommas_Left Or pviTrimCommasOption = belleLia_Constants.FileReadTrimCommas.fr_TrimCommas_LeftRight Then
                ' Right trimming has already run, so with LeftRight this scans the shortened text.
                ' If every character is a comma, the loop ends one past the length and Mid returns
                ' "". ",,x" becomes "x", and fr_TrimCommas_No leaves the text untouched.
                For liX = 1 To Len(prsText)
                    If Mid(prsText, liX, 1) <> gs_Comma Then
                        Exit For
                    End If
                Next liX
                prsText = Mid(prsText, liX)
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Sub
    ' ****************************************************************************************
    Public Shared Function FileNameValidFnB(ByVal psFile As String) As Boolean

        Dim lsPath As String = ""
        Dim lsExtension As String

        ' The result starts as False, so every early Exit Function below reports the name as
        ' invalid.
        FileNameValidFnB = False

        ' A double backslash is allowed only at the very start, as in a network path. The checks
        ' that follow also reject an empty name, any character from gs_FileSpecCharsIllegal, "..",
        ' a backslash or colon followed by a dot, a colon followed by a space, and a lone dot.
        If InStr(psFile, gs_2BackSlash) > 1 Then Exit Function

        'Disallow illegal characters:
        If Len(psFile) = 0 Or InstrTblFnL(1, psFile, gs_FileSpecCharsIllegal) > 0 _
              Or InStr(psFile, gs_Dot & gs_Dot) > 0 Or InStr(psFile, gs_BackSlash & gs_Dot) > 0 Or InStr(psFile, ":" & gs_Dot) > 0 Or InStr(psFile, ": ") > 0 Or psFile = gs_Dot Then
            Exit Function
        End If

        ' FileNameExtractFnS returns the part after the last backslash. A colon there, as in
        ' "C:file" where no backslash exists, fails the next check.
        lsExtension = FileNameExtractFnS(psFile, lsPath)

        'Disallow illegal characters:
        If InstrTblFnL(1, lsExtension, gs_BackSlash & ":") > 0 Then
            Exit Function
        End If

        ' From here runtime errors are swallowed. If Dir raises error 52 or 68 the result stays
        ' False; otherwise it is True only when psFile is not an existing folder, so a name that
        ' does not exist yet can pass. PathValidFnB may rewrite its ByRef argument, but that
        ' touches only this method's ByVal copy.
        On Error Resume Next

        lsExtension = Dir(psFile)
        If Err.Number <> 52 And Err.Number <> 68 Then
            FileNameValidFnB = (Not PathValidFnB(psFile))
        End If

    End Function

    ' ****************************************************************************************
    Public Shared Function PathAppendBackslashFnS(ByVal psPath As String, Optional ByVal pbRemoveBackslash As Boolean = False) As String

        Dim lsSlash As String

        Try

            lsSlash = ""
            PathAppendBackslashFnS = ""

            ' Empty input returns an empty string in both modes.
            If Len(psPath) > 0 Then
                If pbRemoveBackslash Then
                    ' In remove mode, text of three characters or fewer keeps its backslash, so a
                    ' drive root "C:\" stays whole while "C:\data\" becomes "C:\data".
                    If Right(psPath, 1) = gs_BackSlash And Len(psPath) > 3 Then
                        Return (Left(psPath, Len(psPath) - 1))
                    Else
                        Return (psPath)
                    End If
                Else
                    ' In append mode a backslash is added only when missing, so "C:\data" and
                    ' "C:\data\" both give "C:\data\".
                    If Right(psPath, 1) <> gs_BackSlash Then
                        lsSlash = gs_BackSlash
                    End If
                    Return (psPath & lsSlash)
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try

    End Function
    ' ****************************************************************************************
    Public Shared Function PathValidFnB(ByRef psPath As String) As Boolean

        Dim lsPath As String

        ' These exits return the function's default False without touching the file system: a
        ' double backslash after the first character, or a path ending in "\." or "\..".
        If InStr(2, psPath, gs_2BackSlash) > 0 Then Exit Function

        If Right(psPath, 2) = gs_BackSlash & gs_Dot Then Exit Function
        If Right(psPath, 3) = gs_BackSlash & gs_Dot & gs_Dot Then Exit Function

        lsPath = PathAppendBackslashFnS(psPath, True)

        On Error Resume Next

        ' If GetAttr raises, for example because nothing exists there, Resume Next skips the
        ' assignment and the result stays False. An existing file also gives False, since its
        ' Directory bit is clear.
        PathValidFnB = ((GetAttr(lsPath) And FileAttribute.Directory) <> 0)
        Err.Clear()

        ' For a valid folder longer than three characters, the caller's variable is rewritten with
        ' exactly one trailing backslash, so "C:\data" comes back as "C:\data\".
        If PathValidFnB And Len(lsPath) > 3 Then
            psPath = lsPath & gs_BackSlash
        End If

    End Function
    ' ****************************************************************************************

End Class
End Namespace
