Imports System.Collections.Generic
Imports System.Collections
Imports System.Runtime.Serialization
Imports transform=Relativity.Query.ConditionBuilder.Specialized

Namespace Query
	''' <summary>
	''' Terms are kept in an untyped ArrayList, so every type that may appear as a term or operand
	''' must be listed here. Any unlisted type will fail data-contract deserialization.
	''' </summary>
	<Serializable()> _
	<DataContract()> _
<KnownType(GetType(Query))> _
<KnownType(GetType(ViewFieldInfo))> _
<KnownType(GetType(EditColumnAclViewFieldInfo))> _
<KnownType(GetType(EditColumnSingleValueViewFieldInfo))> _
<KnownType(GetType(Condition))> _
<KnownType(GetType(Integer))> _
<KnownType(GetType(Integer()))> _
<KnownType(GetType(String))> _
<KnownType(GetType(String()))> _
<KnownType(GetType(Boolean))> _
<KnownType(GetType(Decimal))> _
<KnownType(GetType(Decimal()))> _
<KnownType(GetType(DateConstantOperand))> _
<KnownType(GetType(MonthConstantOperand))> _
<KnownType(GetType(SqlParameterOperand))> _
<KnownType(GetType(SqlDateRangeParameterOperand))> _
<KnownType(GetType(SqlMonthParameterOperand))> _
<KnownType(GetType(InClauseOperandXmlParameterBacked))> _
<KnownType(GetType(InClauseOperandTableValuedParameterBacked))> _
<KnownType(GetType(InClauseOperandSqlBacked))> _
<KnownType(GetType(TextLikeOperand))> _
<KnownType(GetType(TextSearchOperand))> _
<KnownType(GetType(LoggedInUser))> _
<KnownType(GetType(BooleanOperator))> _
<KnownType(GetType(LikeOperatorType))> _
<KnownType(GetType([Operator]))> _
	Public Class Condition
		Implements IEnumerable

#Region " Constructors and Initializers "

		''' <summary>
		''' Creates a new, empty instance of the <see cref="Condition"/> class.
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' For an evaluation or subquery condition, term 0 is the field, term 1 the operator, and
		''' terms 2 onward the operands. For a container, conditions alternate with BooleanOperator
		''' values. Example: C1, Or, C2, And, C3.
		''' </summary>
		<DataMember()> Protected _terms As New ArrayList

#End Region

        ''' <summary>
        ''' Valid only when term 0 is a field. An empty condition fails on the index, and a
        ''' container fails converting its first Condition.
        ''' </summary>
        Public ReadOnly Property PrimaryOperand As ViewFieldInfo
            Get
                Return _terms(0)
            End Get
        End Property

        Public ReadOnly Property [Operator] As [Operator]
            Get
                Return _terms(1)
            End Get
        End Property

		Public Overridable ReadOnly Property Type() As ConditionType
			Get
				Dim condType As ConditionType
				' This implementation looks only at term 0 and term 2. It never returns
				' BaseSecurity.
				If _terms.Count = 0 Then
					condType = ConditionType.Empty
				ElseIf TypeOf (_terms.Item(0)) Is Condition Then
					''if the very first term in the condition is another condition, it is a "container expression"			
					condType = ConditionType.ContainerExpression
				ElseIf _terms.Count > 2 AndAlso TypeOf (_terms(2)) Is Query Then
					''There is an initialization sub that allows you to compare an expression to a query.
					'' If this is the case, the condition contains a "subquery term item"
					condType = ConditionType.Subquery
				Else '' this could be anything; one field compared to a value or another field, a condition within conditions, etc...
					condType = ConditionType.EvaluationExpression
				End If
				Return condType
			End Get
		End Property

        Public ReadOnly Property AdditionalOperands As IList
            Get
                ' Returns a fresh collection each call, so changing it does not alter the terms.
                ' With exactly two terms the loop runs zero times. Example: field, In, 1, 2 gives
                ' {1, 2}.
                If _terms.Count < 2 Then
                    Return New Object() {}
                Else
                    Dim additionalOperandsList As New ArrayList
                    Dim index As Integer
                    For index = 2 To _terms.Count - 1
                        additionalOperandsList.Add(_terms(index))
                    Next index
                    Return additionalOperandsList
                End If
            End Get
        End Property

        Public ReadOnly Property HasAdditionalOperands As Boolean
            Get
                ' The getter above never returns Nothing, so this is True exactly when there are
                ' three or more terms.
                If Me.AdditionalOperands Is Nothing OrElse AdditionalOperands.Count < 1 Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property
        ''' <summary>
        ''' Specifies that the current Condition should be NOTed. 
        ''' </summary>
        Public Shared Operator Not(ByVal condition1 As Condition) As Condition
            ' Not builds a new condition through Invert, leaving the operand unchanged.
            Return condition1.Invert
        End Operator

		''' <summary>
		''' Specifies that the current Condition Or the supplied Condition must be true. 
		''' </summary>
		Public Shared Operator Or(ByVal condition1 As Condition, ByVal condition2 As Condition) As Condition
			' The result is a new container that references both conditions rather than copying
			' them. Or is placed between them.
			Dim newCondition As New Condition
			newCondition.Add(condition1)
			newCondition.Add(BooleanOperator.Or, condition2)
			Return newCondition
		End Operator

		''' <summary>
		''' Specifies that the current Condition And the supplied Condition must be true.
		''' </summary>
		Public Shared Operator And(ByVal condition1 As Condition, ByVal condition2 As Condition) As Condition
			' Add without an operator inserts And between the two conditions.
			Dim newCondition As New Condition
			newCondition.Add(condition1)
			newCondition.Add(condition2)
			Return newCondition
		End Operator

		Private _negate As Boolean
		<DataMember()>
		Public Property Negate() As Boolean
			Get
				Return _negate
			End Get
			Set(ByVal value As Boolean)
				_negate = value
			End Set
		End Property

	    ''' <summary>
	    ''' Determines if a condition has the sub query condition structure for the extraction optimization.
	    ''' </summary>
	    Public ReadOnly Property IsRelationalSubQueryCondition As Boolean
	        Get
	            ' A Subquery type already guarantees term 2 is a Query. This additionally requires
	            ' the field's category to be Relational.
	            Return Me.Type = ConditionType.Subquery _
                           AndAlso Me.PrimaryOperand.Category = FieldCategory.Relational _
                           AndAlso Me.HasAdditionalOperands _
                           AndAlso TypeOf(Me.AdditionalOperands(0)) Is Query
	        End Get
	    End Property

        ''' <summary>
        ''' Determines if a condition has the sub query condition structure for the extraction optimization.
        ''' </summary>
        Public ReadOnly Property IsExtractableSubQueryCondition As Boolean
            Get
                ' Matches only an ArtifactID base field under In whose subquery selects from the
                ' same artifact type, checked by both id and table name.
                Return Me.Type = ConditionType.Subquery _
                           AndAlso Me.PrimaryOperand.FieldIsArtifactBaseField _
                           AndAlso Me.PrimaryOperand.AvfColumnName = "ArtifactID" _
                           AndAlso Me.Operator = [Operator].In _
                           AndAlso Me.HasAdditionalOperands _
                           AndAlso TypeOf (Me.AdditionalOperands(0)) Is Query _
                           AndAlso CType(Me.AdditionalOperands(0), Query).ArtifactType.Id = Me.PrimaryOperand.ArtifactTypeID _
                           AndAlso CType(Me.AdditionalOperands(0), Query).ArtifactType.TableName = PrimaryOperand.ArtifactTypeTableName
            End Get
        End Property

        ''' <summary>
        ''' This is used to handle conditions involving sub queries.
        ''' Implicitly creates an inClause subcondition grouped under the provided field instance.
        ''' If this condition contains more than one item, the terms used to create this sub condition
        ''' will be moved into the current condition instance.  If this condition contains only one term, the current
        ''' condition instance will be empty upon return.
        ''' The Query's column is implicitly used when referring to the sub query.
        ''' </summary>
        Friend Sub InitializeCondition(ByVal query As Query)
            ' The subquery's first column becomes the field. A query with no columns fails on
            ' Columns(0), before the single-column check below runs.
            Dim fld As New ViewFieldInfo(query.Columns(0))
            Me.InitializeCondition(fld, query)
        End Sub

        ''' <summary>
        ''' This is used to handle conditions involving sub queries.
        ''' Implicitly creates an inClause subcondition grouped under the provided field instance.
        ''' If this condition contains more than one item, the terms used to create this sub condition
        ''' will be moved into the current condition instance.  If this condition contains only one term, the current
        ''' condition instance will be empty upon return.
        ''' </summary>
        Friend Sub InitializeCondition(ByVal field As ViewFieldInfo, ByVal query As Query)
            ' Both checks run before any term changes, so a rejected query leaves this condition
            ' as it was.
            If query.Type <> Query.QueryType.Subquery Then
                Throw New ArgumentException("Queries used as subconditions must be of type 'Subquery'")
            End If

            If query.Columns.Count <> 1 Then
                Throw New ArgumentException("Subcondition queries must have only one select column")
            End If

            ' Storing the query as term 2 is what makes Type report Subquery.
            Me.InitializeCondition(field, [Operator].In, New Object() {query})
        End Sub


        ''' <summary>
        ''' Initializes the condition by defining it's evaluated field, the operator used to evaluate the field, and the additional operands.
        ''' This is used to handle evaluations that contain 'n' values within in addition to the required two arguments. Namely, This is used for 'in' terms
        ''' where you can specify 'n' values to compare the primary operand to.  An exception is thrown if the additionalOperand parameter is not an array. This
        ''' method is "Public Overridable" because other objects can call it to obtain the behavior of clearing the term list.
        ''' </summary>
        Friend Sub InitializeCondition(ByVal field As ViewFieldInfo, ByVal op As [Operator])
            ' Passing Nothing leaves the condition with only the field and the operator.
            InitializeCondition(field, op, Nothing)
        End Sub

        ''' <summary>
        ''' Initializes the condition by defining the evaluated field, the operator used to evaluate the field, and the additional operands.
        ''' This is used to handle evaluations that contain 'n' values within in addition to the required two arguments. Namely, This is used for 'in' terms
        ''' where you can specify 'n' values to compare the primary operand to.  An exception is thrown if the additionalOperand parameter is not an array. This
        ''' method is "Public Overridable" because other objects can call it to obtain the behavior of clearing the term list.
        ''' </summary>
        ''' <param name="additionalOperands"> One or more additional operands to be used in the condition.</param>
        Friend Sub InitializeCondition(ByVal field As ViewFieldInfo, ByVal op As [Operator], ByVal additionalOperands As IEnumerable)
            ' Clearing first discards all earlier terms, including a container's sub-conditions.
            ' Negate is not reset.
            _terms.Clear()
            _terms.Add(field)
            _terms.Add(op)

            ' Every element of the enumerable becomes its own term. Callers wrap a single value or
            ' an array in an Object array so it stays one term.
            If Not additionalOperands Is Nothing Then
                For Each operand In additionalOperands
                    _terms.Add(operand)
                Next
            End If

        End Sub

		''' <summary>
		''' Adds a condition term to this query
		''' </summary>
		''' <param name="condition">The condition to add</param>
		Public Sub Add(ByVal condition As Condition)
			' Add without an operator defaults to And.
			Me.Add(BooleanOperator.And, condition)
		End Sub

		Public ReadOnly Property IsEmpty() As Boolean
			Get
				Return _terms.Count = 0
			End Get
		End Property

        ''' <summary>
        ''' Adds a condition term to this query operating with the specified BooleanOperator
        ''' </summary>
        ''' <param name="operator">The operator (AND, OR...)</param>
        ''' <param name="condition">The condition to add</param>
        ''' <exception cref="InvalidOperationException">Thrown when a condition is added with an operator but is the first item in the collection. You can't start a condition list with an operator.</exception>
        Public Sub Add(ByVal [operator] As BooleanOperator, ByVal condition As Condition)
            ' No operator is placed before the first term, so a container always starts with a
            ' Condition and then alternates operator, condition.
            If _terms.Count > 0 Then
                _terms.Add([operator])
            End If
            _terms.Add(condition)
        End Sub

		Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			' Enumerates the raw terms, including the BooleanOperator items between conditions.
			Return _terms.GetEnumerator()
		End Function

		Public Function Invert() As Condition
			' Negate starts as this condition's own value. Only evaluation and subquery conditions
			' flip it; containers keep theirs and push the inversion into their children.
			Dim invertedTerms As New ArrayList
			Dim negate As Boolean = Me._negate

			' Grouping happens before operators are swapped, so And binds tighter. Example: A And
			' B Or C is first regrouped as (A And B) Or C.
			Dim invertedCondition As Condition = Me.PreserveBooleanPrecedence()

			If {Condition.ConditionType.EvaluationExpression, Condition.ConditionType.Subquery}.Contains(Me.Type) Then
				negate = Not Me._negate
			End If

			' For Objects fields only Negate flips. The result shares this condition's term list,
			' so later changes to either one show in both.
			If Me.Type = ConditionType.EvaluationExpression AndAlso Me._terms(0) IsNot Nothing AndAlso  Me.PrimaryOperand.FieldType = FieldTypeHelper.FieldType.Objects  Then

				'Adding the application of a specific invertion on those object fields using (NOT) operator
				' Also, should not be converted by boolean operator NOT
				invertedTerms = invertedCondition._terms
			Else
				' Child conditions are inverted recursively. And becomes Or, and any other
				' BooleanOperator becomes And (De Morgan).
				For Each item In invertedCondition
					Dim asCondition As Condition
					Dim asBooleanOperator As BooleanOperator
					asCondition = TryCast(item, Condition)
					If Not (asCondition Is Nothing) Then

						''9/17/2009 - bug 639372 - I need this to handle the invert of parenn:
						''TextLikeOperands
						invertedTerms.Add(asCondition.Invert)
					Else
						If TypeOf item Is BooleanOperator Then
							asBooleanOperator = CType(item, BooleanOperator)
							If asBooleanOperator = BooleanOperator.And Then
								invertedTerms.Add(BooleanOperator.Or)
							Else
								invertedTerms.Add(BooleanOperator.And)
							End If
						Else
							' Fields, operators and operand values are copied over unchanged.
							invertedTerms.Add(item)
						End If
					End If
				Next
			End If



			' Inverting always returns a new Condition; this instance is never modified.
			Dim invertedResult As New Condition
			invertedResult.Negate = negate
			invertedResult._terms = invertedTerms

			Return invertedResult
		End Function

		''' <summary>
		''' Preserves boolean AND/OR precedence by creating new parenthesized condition groups. This
		''' uses the same algorithm as ConditionBuilder.BuildConditionTermList().
		''' </summary>
		''' <returns>A new condition that is equal to the current condition, but with the precedence of
		''' boolean operators expressed explicitly.</returns>
		Private Function PreserveBooleanPrecedence() As Condition
			' Splits a container at each Or and wraps every run between them in its own group,
			' making And precedence explicit.
			Dim result As Condition

			' Conditions that are not containers are returned unchanged.
			Select Case Me.Type
				Case Condition.ConditionType.ContainerExpression
					Dim terms As ArrayList = Me._terms
					Dim orPositions As New List(Of Integer)
					Dim ix As Integer

					''Find all of the ORs
					For ix = 0 To terms.Count - 1
						If TypeOf terms(ix) Is BooleanOperator AndAlso CType(terms(ix), BooleanOperator) = BooleanOperator.Or Then
							orPositions.Add(ix)
						End If
					Next

					''if there are not ORs, or if the only booleanOperators are ORs dont do it.
					If orPositions.Count = 0 OrElse orPositions.Count = terms.OfType(Of BooleanOperator).Count Then
						result = Me
					Else
						' The new container keeps this condition's Negate.
						result = New Condition With {.Negate = Me.Negate}
						Dim lowerIx As Integer = 0
						' A sentinel at terms.Count makes the run after the last Or come out as a
						' group. Example: A, And, B, Or, C gives positions 3 and 5, producing
						' groups (A And B) and C.
						orPositions.Add(terms.Count)
						For Each ix In orPositions
							Dim conditionToAdd As Condition
							Dim count As Integer = ix - lowerIx
							' A run of one Condition is used directly. Longer runs are wrapped,
							' and GetRange copies that slice out of the original list.
							If count = 1 AndAlso TypeOf terms(lowerIx) Is Condition Then
								''If I am only going to add 1 object and that object is a condition, incorporate it straight into the new condition.
								conditionToAdd = CType(terms(lowerIx), Condition)
							Else
								''Otherwise, a grouping is necessary - wrap it in a new condition.
								conditionToAdd = New Condition() With {._terms = terms.GetRange(lowerIx, count)}
							End If
							' Add drops the operator for the first group, so the groups are joined
							' only by the Ors between them.
							result.Add(BooleanOperator.Or, conditionToAdd)
							lowerIx = ix + 1
						Next
					End If

				Case Else
					result = Me

			End Select

			Return result
		End Function

#Region " Conditions Collection Methods "

		''' <summary>
		''' Methods to manipulate conditions during condition and view editing. These should be marked friend
		''' because they should only be needed by the UI, not application code.
		''' </summary>
        ''' <param name="indexOfItem">The index of the condition term to be replaced.</param>
		''' <param name="newItem">The condition term to replace the old condition term.</param>
		''' <remarks>the newItem must be of the same type as the item to be replaced.</remarks>
		''' <exception cref="ArgumentOutOfRangeException">Thrown when an attempt is made to replace an item that doesn't exist</exception>
		Public Sub ReplaceTermItem(ByVal indexOfItem As Integer, ByVal newItem As Object)
			If _terms.Count > 0 Then
				Try
					' The item is replaced only when the new item's type exactly matches the old
					' one. Otherwise the call returns with nothing changed. An empty condition is
					' also left unchanged.
					If newItem.GetType Is _terms(indexOfItem).GetType Then
						_terms(indexOfItem) = newItem
					End If

				Catch ex As IndexOutOfRangeException
					Throw New ArgumentOutOfRangeException("indexOfItem", String.Format("No Condition term exists for {0} in list of {1} term items.", indexOfItem, _terms.Count))
				End Try

			End If

		End Sub

#End Region

		''' <summary>
		''' Type reports these values as follows: Empty for no terms, ContainerExpression when term
		''' 0 is a Condition, Subquery when term 2 is a Query, and EvaluationExpression otherwise.
		''' </summary>
		Public Enum ConditionType
			Empty
			''' <summary>
			''' This is a condition that is anded or ored together and evaluates as (Condition AND/OR Condition AND/OR . . .)
			''' </summary>
			ContainerExpression

			''' <summary>
			''' This is a condition that evaluates one FieldType to one or more other FieldTypes
			''' </summary>
			EvaluationExpression

			''' <summary>
			''' This is a query as a term of the condition
			''' </summary>
			Subquery

			BaseSecurity
		End Enum

	End Class
End Namespace
