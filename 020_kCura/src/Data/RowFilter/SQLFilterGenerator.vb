Imports System.Text

Namespace Data.RowFilter
    ''' <summary>
    ''' Turns a Condition tree into parenthesised filter text. Overridable Transform hooks and
    ''' prefix and suffix properties let subclasses change how each term type is rendered.
    ''' </summary>
    <Serializable()>
    Public Class SQLFilterGenerator
        ''' <summary>
        ''' Set by TransformOperator and read by TransformLiteralValue, so each literal is wrapped
        ''' according to the operator before it. Generate does not reset it, so the value carries
        ''' over between calls on one instance.
        ''' </summary>
        Private _lastOperator As OperatorEnum = OperatorEnum.NotSet
        Protected Property LastOperator() As OperatorEnum
            Get
                Return _lastOperator
            End Get
            Set(ByVal value As OperatorEnum)
                _lastOperator = value
            End Set
        End Property

        ''' <summary>
        ''' Updated for each column term as it is rendered, so overriding transforms can consult it.
        ''' </summary>
        Private _LastColumn As DataColumn
        Protected Property LastColumn() As DataColumn
            Get
                Return _LastColumn
            End Get
            Set(ByVal value As DataColumn)
                _LastColumn = value
            End Set
        End Property

        ''' <summary>
        ''' When True, '[' in literals is written as '[[]'. The same happens for any value
        ''' containing character 11.
        ''' </summary>
        Private _escapeBrackets As Boolean = False

        Public Sub New()
            'Nothing
        End Sub

        Public Sub New(ByVal escapeBrackets As Boolean)
            _escapeBrackets = escapeBrackets
        End Sub

        ''' <summary>
        ''' Written before each parenthesised group, nested ones included, and followed by a space.
        ''' ConditionSuffix goes after the closing parenthesis.
        ''' </summary>
        Protected Overridable ReadOnly Property ConditionPrefix() As String
            Get
                Return ""
            End Get
        End Property
        Protected Overridable ReadOnly Property ConditionSuffix() As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' An empty condition yields an empty string. Otherwise the whole tree is rendered, with
        ''' columnPrefix placed before every column name and dynamic allowing N-prefixed literals.
        ''' </summary>
        Public Function Generate(ByVal condition As Condition, ByVal dynamic As Boolean, Optional ByVal columnPrefix As String = "") As String
            If condition.Count > 0 Then
                Return TransformCondition(condition, dynamic, columnPrefix)
            Else
                Return ""
            End If
        End Function

        Protected Function TransformCondition(ByVal condition As Condition, ByVal dynamic As Boolean, ByVal columnPrefix As String) As String
            Dim sqlText As New StringBuilder
            sqlText.Append("(")
            For Each term As Object In condition
                ' Dispatches on the runtime type name, so a term whose type has any other name,
                ' including a subclass of a term type, adds nothing to the output.
                Select Case term.GetType.Name
                    Case "Condition"
                        Dim subCondition As Condition = CType(term, Condition)
                        ' Named clusters go through the overridable TransformConditionCluster
                        ' hook, while unnamed ones recurse directly. Each produces its own
                        ' prefixed group.
                        If subCondition.ClusterName <> "" Then
                            sqlText.Append(TransformConditionCluster(subCondition, dynamic, columnPrefix))
                        Else
                            sqlText.Append(TransformCondition(subCondition, dynamic, columnPrefix))
                        End If
                    Case "DataColumn"
                        _LastColumn = CType(term, DataColumn)
                        sqlText.Append(TransformDataColumn(_LastColumn, columnPrefix))
                    Case "LiteralValue"
                        sqlText.Append(TransformLiteralValue(CType(term, LiteralValue), dynamic))
                    Case "NullValue"
                        sqlText.Append(TransformNullValue)
                    Case "Operator"
                        ' Operators are padded with spaces. For example, column Name, Equals and
                        ' literal O'Brien with prefix t. render as (t.Name = 'O''Brien') preceded
                        ' by a space, using the default prefix and suffix.
                        sqlText.Append(" ")
                        sqlText.Append(TransformOperator(CType(term, [Operator])))
                        sqlText.Append(" ")
                End Select
            Next
            sqlText.Append(")")
            Return ConditionPrefix & " " & sqlText.ToString() & ConditionSuffix
        End Function

        Protected Overridable Function TransformConditionCluster(ByVal condition As Condition, ByVal dynamic As Boolean, ByVal columnPrefix As String) As String
            Return TransformCondition(condition, dynamic, columnPrefix)
        End Function

        Protected Overridable Function TransformDataColumn(ByVal dataColumn As DataColumn, ByVal columnPrefix As String) As String
            Return columnPrefix & dataColumn.Name
        End Function

        Protected Overridable Function TransformOperator(ByVal [operator] As [Operator]) As String
            ' Recorded before mapping, logical operators included, so a literal right after And or
            ' Or falls into the default branch of TransformLiteralValue.
            _lastOperator = [operator].Value
            Select Case [operator].Value
                ' All three pattern operators map to like. TransformLiteralValue adds the leading
                ' or trailing stars that tell them apart.
                Case OperatorEnum.BeginsWith
                    Return "like"
                Case OperatorEnum.Contains
                    Return "like"
                Case OperatorEnum.EndsWith
                    Return "like"
                Case OperatorEnum.Equals
                    Return "="
                Case OperatorEnum.Is
                    Return "IS"
                Case OperatorEnum.IsGreaterThan
                    Return ">"
                Case OperatorEnum.IsGreaterThanOrEqualTo
                    Return ">="
                Case OperatorEnum.IsLessThan
                    Return "<"
                Case OperatorEnum.IsLessThanOrEqualTo
                    Return "<="
                Case OperatorEnum.LogicalAnd
                    Return "And"
                Case OperatorEnum.LogicalNot
                    Return "Not"
                Case OperatorEnum.LogicalOr
                    Return "Or"
                Case OperatorEnum.In
                    Return "In"
                ' NotSet renders as IS NULL, and a literal directly after it renders as an empty
                ' string.
                Case OperatorEnum.NotSet
                    Return "IS NULL"
                Case Else
                    Return String.Empty
            End Select
        End Function

        Protected Overridable Function TransformNullValue() As String
            Return "NULL"
        End Function

        Protected Overridable Function TransformLiteralValue(ByVal LiteralValue As LiteralValue, ByVal dynamic As Boolean) As String
            ' The N prefix is used only when the caller asked for dynamic text and the literal is
            ' Unicode.
            dynamic = dynamic And LiteralValue.IsUnicode

            Dim value As String = LiteralValue.Value
            ' Single quotes are doubled first, so the quotes added later are never escaped.
            value = value.Replace("'", "''")
            If value.IndexOf(ChrW(11)) <> -1 OrElse _escapeBrackets Then
                value = value.Replace("[", "[[]")
            End If

            ' Only one outer star on each side survives. For example, **a*b trims to a*b, the
            ' inner star becomes [*], and the leading star is put back, giving *a[*]b.
            Dim startsWithStar As Boolean = (value <> "") AndAlso (value.Chars(0) = "*"c)
            Dim endsWithStar As Boolean = (value <> "") AndAlso (value.Chars(Math.Max(value.Length - 1, 0)) = "*"c)
            value = value.Trim("*"c)
            value = value.Replace("*", "[*]")

            ' Percent signs are removed from both ends and not restored. Inner ones are bracketed
            ' as [%].
            value = value.Trim("%"c)
            value = value.Replace("%", "[%]")

            If startsWithStar Then value = "*" & value
            If endsWithStar Then value = value & "*"

            ' The operator recorded last decides the wrapping. Pattern operators add stars, In
            ' adds parentheses without quotes, and NotSet yields an empty string.
            Select Case _lastOperator
                Case OperatorEnum.BeginsWith
                    If dynamic Then
                        Return "N'" & value & "*'"
                    Else
                        Return "'" & value & "*'"
                    End If
                Case OperatorEnum.Contains
                    If dynamic Then
                        Return "N'*" & value & "*'"
                    Else
                        Return "'*" & value & "*'"
                    End If
                Case OperatorEnum.EndsWith
                    If dynamic Then
                        Return "N'*" & value & "'"
                    Else
                        Return "'*" & value & "'"
                    End If
                Case OperatorEnum.In
                    ' The value is placed inside parentheses unquoted, so the caller supplies the
                    ' list text; its single quotes have already been doubled.
                    Return "(" & value & ")"
                Case OperatorEnum.NotSet
                    Return ""
                Case Else
                    Select Case LiteralValue.DataType
                        Case RowFilter.LiteralValue.DataTypeEnum.Boolean
                            ' TRUE and FALSE, in any case, become 1 and 0. Any other Boolean text
                            ' drops out of this Select to the reset below.
                            Select Case value.ToUpper()
                                Case "TRUE"
                                    Return "1"
                                Case "FALSE"
                                    Return "0"
                            End Select
                        Case RowFilter.LiteralValue.DataTypeEnum.Date
                            If dynamic Then
                                Return "N'" & value & "'"
                            Else
                                Return "#" & value & "#"
                            End If
                        Case Else
                            ' Only [[] is turned back into [, so the [*] and [%] escapes stay.
                            If value.IndexOf(ChrW(11)) <> -1 OrElse _escapeBrackets Then 'Restore Replaced brackets
                                value = value.Replace("[[]", "[")
                            End If
                            If UseStringConstantNotation() Then
                                If dynamic Then
                                    Return "N'" & value & "'"
                                Else
                                    Return "'" & value & "'"
                                End If
                            Else
                                Return value
                            End If
                    End Select
                    ' Reached only by an unmatched Boolean value. The recorded operator is cleared
                    ' and Nothing is returned, which StringBuilder.Append adds as no text.
                    _lastOperator = OperatorEnum.NotSet
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' A subclass returning False gets the escaped value with no surrounding quotes in the
        ''' default branch.
        ''' </summary>
        Protected Overridable Function UseStringConstantNotation() As Boolean
            Return True
        End Function
    End Class
End Namespace
