Imports dalnoNex.IDAO

Namespace IDAO

    ''' <summary>
    ''' One filter condition: a column name, an operator and a value, tested against a supplied
    ''' value through IsTrue.
    ''' </summary>
    Friend Class Criteria

        ' Member Variables
        Private _ColumnName As String
        Private _ColumnType As IDAO_Constants.DataTypeEnum
        Private _ColumnValue As Object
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
        ''' Both sides are compared as strings from ToString, so ordering is textual. With
        ''' ColumnValue 10 and pvoValue 9, "&lt;" is True because "10" sorts before "9". A Nothing
        ''' on either side throws on ToString. ColumnType plays no part in the test.
        ''' </summary>
        ReadOnly Property IsTrue(ByVal pvoValue As Object) As Boolean
            Get
                Select Case Me.Operand
                    Case "="
                        If Me.ColumnValue.ToString = pvoValue.ToString Then
                            IsTrue = True
                        Else
                            IsTrue = False
                        End If
                    Case "<"
                        If Me.ColumnValue.ToString < pvoValue.ToString Then
                            IsTrue = True
                        Else
                            IsTrue = False
                        End If
                    Case ">"
                        If Me.ColumnValue.ToString > pvoValue.ToString Then
                            IsTrue = True
                        Else
                            IsTrue = False
                        End If
                    Case "<="
                        If Me.ColumnValue.ToString <= pvoValue.ToString Then
                            IsTrue = True
                        Else
                            IsTrue = False
                        End If
                    Case ">="
                        If Me.ColumnValue.ToString >= pvoValue.ToString Then
                            IsTrue = True
                        Else
                            IsTrue = False
                        End If
                    Case Else
                        ' Only the five operators above are accepted. The "" left by the
                        ' parameterless constructor throws here, and so does "<>". Inside a
                        ' property getter the reported method name is get_IsTrue.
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
        ''' Defaults are an empty name and operator, no value and dbTypeNotSet.
        ''' </summary>
        Sub New()

            _ColumnName = ""
            _ColumnType = IDAO_Constants.DataTypeEnum.dbTypeNotSet
            _ColumnValue = Nothing
            _Operand = ""

        End Sub
        Sub New(ByVal pvsColumnName As String, ByVal pvsOperand As String, ByVal pvsColumnValue As Object, Optional ByVal pveColumnType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet)
            ' Sets the defaults first, so ColumnType stays dbTypeNotSet unless a type is passed.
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
