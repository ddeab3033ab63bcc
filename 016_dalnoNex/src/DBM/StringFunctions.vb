' Converts property values to and from text, choosing the conversion by a DataTypeEnum, and tests
' whether a word appears as a whole entry in a comma-separated list, ignoring case.
Imports DAL8
Imports dalnoNex.IDAO.IDAO_Constants
Namespace DBM

    Public Class StringFunctions
        Private Const gs_Comma As String = ","

        Public Shared Function PropertyToString(ByVal pviPropertyType As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum, ByVal pvoPropertyValue As Object) As String
            Try
                Select Case pviPropertyType
                    Case dalnoNex.IDAO.IDAO_Constants.DataTypeEnum.dbBoolean
                        ' Booleans are written as -1 and 0, the numeric values of True and False
                        ' in VB, and ToVariant reads them back.
                        If CType(pvoPropertyValue, Boolean) Then
                            Return "-1"
                        Else
                            Return "0"
                        End If
                    Case Else
                        ' Every other type is converted to a string with each single quote
                        ' doubled, the escape used inside a quoted SQL literal, so it's becomes
                        ' it''s.
                        Return Replace(CType(pvoPropertyValue, String), "'", "''")
                End Select
            Catch ex As Exception
                Throw New Exception("Error in PropertyToString:" & ex.Message)
            End Try
        End Function

        Public Shared Function ToVariant(ByVal pviPropertyType As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum, ByVal pvsPropertyValue As String) As Object
            Try
                Select Case pviPropertyType
                    Case DataTypeEnum.dbBoolean
                        ' Only the exact text 0 gives False. The text -1, 1, an empty string or
                        ' any other text gives True.
                        If pvsPropertyValue = "0" Then
                            Return False
                        Else
                            Return True
                        End If
                    Case DataTypeEnum.dbDouble
                        ' Text that is not a valid number raises an error, which is rewrapped
                        ' below. A dbLong value comes back as a 64-bit Int64.
                        Return CType(pvsPropertyValue, Double)
                    Case DataTypeEnum.dbLong
                        Return CType(pvsPropertyValue, Int64)
                    Case Else
                        Return pvsPropertyValue
                End Select
            Catch ex As Exception
                Throw New Exception("Error in ToVariant:" & ex.Message)
            End Try
        End Function

        Public Shared Function StringInCommaListFnB(ByVal pvsSource As String, ByVal pvsSearch As String) As Boolean

            If Len(pvsSearch) > 0 Then
                ' Commas are added around both strings so that only whole entries match, ignoring
                ' case: b in a,B,c gives True, but b in abc,d gives False. Spaces count, so b does
                ' not match in a, b.
                Return InStr(gs_Comma + UCase(pvsSource) + gs_Comma, gs_Comma + UCase(pvsSearch) + gs_Comma) <> 0
            Else
                ' An empty search string always returns False rather than matching an empty entry.
                Return False
            End If

        End Function

    End Class

End Namespace
