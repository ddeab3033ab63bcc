' Represents one filter condition (a column name, an operator, a value and an optional column
' type) and tests a value supplied by the caller against it. A condition is built with either
' constructor or by setting the properties. IsTrue, also reachable as the default Item and as
' CompareFieldValue, picks the operator and reads the sign returned by CompareValues, which orders
' the supplied value against ColumnValue as a date, a number or text.
Imports dalnoNex.IDAO

Namespace IDAO

    Friend Class Criteria

        ' Member Variables
        Private _ColumnName As String
        ''' <summary>
        ''' dbTypeNotSet (-1) lets CompareValues infer the kind from the values themselves.
        ''' </summary>
        Private _ColumnType As IDAO_Constants.DataTypeEnum
        Private _ColumnValue As Object
        ''' <summary>
        ''' Must be one of =, &lt;, &gt;, &lt;= or &gt;=; anything else, including &lt;&gt; and the
        ''' empty default, makes IsTrue throw.
        ''' </summary>
        Private _Operand As String

        Property ColumnName() As String
            Get
                ColumnName = _ColumnName
            End Get
            Set(ByVal value As String)
                _ColumnName = value
            End Set
        End Property

        Property ColumnType() As IDAO_Constants.DataTypeEnum
            Get
                ColumnType = _ColumnType
            End Get
            Set(ByVal value As IDAO_Constants.DataTypeEnum)
                _ColumnType = value
            End Set
        End Property
        Property ColumnValue() As Object
            Get
                ColumnValue = _ColumnValue
            End Get
            Set(ByVal value As Object)
                _ColumnValue = value
            End Set
        End Property
        Property Operand() As String
            Get
                Operand = _Operand
            End Get
            Set(ByVal value As String)
                _Operand = value
            End Set
        End Property
        ''' <summary>
        ''' Numeric and date columns are compared by value, other values as strings from ToString.
        ''' The column's kind is ColumnType or, where none is given, the side that is not text. A
        ''' Nothing on either side throws on ToString.
        ''' </summary>
        ReadOnly Property IsTrue(ByVal pvoValue As Object) As Boolean
            Get
                ' Each branch turns CompareValues' sign into the answer: with <= a result of -1 or
                ' 0 gives True, and 1 gives False.
                Select Case Me.Operand
                    Case "="
                        If CompareValues(pvoValue) = 0 Then
                            IsTrue = True
                        Else
                            IsTrue = False
                        End If
                    Case "<"
                        If CompareValues(pvoValue) < 0 Then
                            IsTrue = True
                        Else
                            IsTrue = False
                        End If
                    Case ">"
                        If CompareValues(pvoValue) > 0 Then
                            IsTrue = True
                        Else
                            IsTrue = False
                        End If
                    Case "<="
                        If CompareValues(pvoValue) <= 0 Then
                            IsTrue = True
                        Else
                            IsTrue = False
                        End If
                    Case ">="
                        If CompareValues(pvoValue) >= 0 Then
                            IsTrue = True
                        Else
                            IsTrue = False
                        End If
                    Case Else
                        ' The message puts the rejected operand in parentheses.
                        Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().Name & ": Unrecognized Operand (" & Me.Operand & ")")
                End Select
            End Get
        End Property

        ''' <summary>
        ''' IsTrue under the name NetRecordset calls it by.
        ''' </summary>
        Default ReadOnly Property Item(ByVal pvoValue As Object) As Boolean
            Get
                Return IsTrue(pvoValue)
            End Get
        End Property

        ''' <summary>
        ''' IsTrue under the name OleRecordset calls it by.
        ''' </summary>
        Function CompareFieldValue(ByVal pvoValue As Object) As Boolean
            Return IsTrue(pvoValue)
        End Function

        ''' <summary>
        ''' Orders pvoValue, the row's value, against ColumnValue: dates and numbers by value, anything else as text.
        ''' </summary>
        Private Function CompareValues(ByVal pvoValue As Object) As Integer
            Dim lveType As IDAO_Constants.DataTypeEnum = Me.ColumnType
            ' With no type set, the kind comes from ColumnValue unless that is text, in which case
            ' the supplied value is used. For example, ColumnValue "5" against 10 infers dbDouble
            ' and compares 10 with 5 as numbers, giving 1, where text order would give -1.
            If lveType = IDAO_Constants.DataTypeEnum.dbTypeNotSet Then
                Dim lvoTyped As Object = If(TypeOf Me.ColumnValue Is String, pvoValue, Me.ColumnValue)
                If TypeOf lvoTyped Is Date Then
                    lveType = IDAO_Constants.DataTypeEnum.dbDate
                ElseIf Not TypeOf lvoTyped Is String AndAlso Not TypeOf lvoTyped Is Boolean AndAlso IsNumeric(lvoTyped) Then
                    lveType = IDAO_Constants.DataTypeEnum.dbDouble
                End If
            End If
            ' Types with no Case here, such as dbBoolean, dbText or dbGUID, go straight to the
            ' text comparison.
            Select Case lveType
                Case IDAO_Constants.DataTypeEnum.dbDate, IDAO_Constants.DataTypeEnum.dbTime
                    ' If either side fails IsDate, this Case returns nothing and control drops to
                    ' the text comparison rather than throwing. The supplied value comes first, so
                    ' a negative result means it is the earlier date.
                    If IsDate(Me.ColumnValue) AndAlso IsDate(pvoValue) Then
                        Return Date.Compare(CDate(pvoValue), CDate(Me.ColumnValue))
                    End If
                Case IDAO_Constants.DataTypeEnum.dbByte, IDAO_Constants.DataTypeEnum.dbInteger, IDAO_Constants.DataTypeEnum.dbLong,
                     IDAO_Constants.DataTypeEnum.dbBigInt, IDAO_Constants.DataTypeEnum.dbSingle, IDAO_Constants.DataTypeEnum.dbDouble,
                     IDAO_Constants.DataTypeEnum.dbFloat, IDAO_Constants.DataTypeEnum.dbCurrency, IDAO_Constants.DataTypeEnum.dbDecimal,
                     IDAO_Constants.DataTypeEnum.dbNumeric
                    ' The same fallback applies when either side is not numeric; as Doubles, 5 and
                    ' 5.0 compare equal.
                    If IsNumeric(Me.ColumnValue) AndAlso IsNumeric(pvoValue) Then
                        Return CDbl(pvoValue).CompareTo(CDbl(Me.ColumnValue))
                    End If
            End Select
            ' Uses VB string operators, which follow the Option Compare setting (Binary unless set
            ' otherwise), so under Binary "10" sorts before "9" and "B" before "a".
            If pvoValue.ToString < Me.ColumnValue.ToString Then Return -1
            If pvoValue.ToString = Me.ColumnValue.ToString Then Return 0
            Return 1
        End Function

        ''' <summary>
        ''' Leaves Operand empty, so IsTrue throws until an operand is set, and leaves the type at
        ''' dbTypeNotSet so kinds are inferred.
        ''' </summary>
        Sub New()

            _ColumnName = ""
            _ColumnType = IDAO_Constants.DataTypeEnum.dbTypeNotSet
            _ColumnValue = Nothing
            _Operand = ""

        End Sub
        Sub New(ByVal pvsColumnName As String, ByVal pvsOperand As String, ByVal pvsColumnValue As Object, Optional ByVal pveColumnType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet)
            ' Runs the defaults first, so a type left at dbTypeNotSet keeps inference on.
            Me.New()

            _ColumnName = pvsColumnName
            _Operand = pvsOperand
            _ColumnValue = pvsColumnValue
            If Not pveColumnType = IDAO_Constants.DataTypeEnum.dbTypeNotSet Then
                _ColumnType = pveColumnType
            End If

        End Sub
    End Class
End Namespace
