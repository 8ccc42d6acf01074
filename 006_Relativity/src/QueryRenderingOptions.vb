''' <summary>
''' Holds the settings that control how query results render choice, multi-value and long-text field
''' values. The two constructors seed the same core fields. The parameterless one supplies defaults,
''' and the other takes the delimiters, hierarchy display and long-text treatment from the caller.
''' Both force TrimMultiChoiceSubquery on and leave LongTextMaxReturnLength without a value. Every
''' other member is a plain property over a private field with no validation, so any setting can be
''' changed after construction. The Serializable attribute lets instances travel through .NET
''' serialization along with their field values.
''' </summary>
<Serializable>
Public Class QueryRenderingOptions

	''' <summary>
	''' Members take implicit values in declaration order, from None = 0 to TokenizedCustomLength =
	''' 5, so inserting or reordering members changes the integer stored for each one.
	''' </summary>
	Public Enum LongTextTransformType As Integer
		None
		Trimmed
		TrimmedCustomLength
		Tokenized
		Paths
		TokenizedCustomLength
	End Enum

	''' <summary>
	''' Only the listed settings come from the caller. IncludeArtifactIDWithValues and
	''' IncludeSecuredObjects stay False, and MultiValueXmlOptions stays Nothing.
	''' </summary>
	Public Sub New(displayChoicesAsHierarchy As Boolean, nestedValueDelimiter As Char, multiValueDelimiter As Char, longTextTreatment As LongTextTransformType)
           Me.TrimMultiChoiceSubquery = True
           Me.DisplayChoicesAsHierarchy = displayChoicesAsHierarchy
           Me.NestedValueDelimiter = nestedValueDelimiter
           Me.MultiValueDelimiter = multiValueDelimiter
           Me.LongTextTreatment = longTextTreatment
           ' Assigning Nothing to a Nullable(Of Integer) leaves it with HasValue False, not zero,
           ' so no length limit is set.
           Me.LongTextMaxReturnLength = Nothing
       End Sub

       ''' <summary>
       ''' Defaults are trimmed long text, a flat choice display, ';' between multiple values and a
       ''' backslash between nested levels.
       ''' </summary>
       Public Sub New()
           Me.TrimMultiChoiceSubquery = True
           Me.DisplayChoicesAsHierarchy = False
           Me.LongTextTreatment = LongTextTransformType.Trimmed
           Me.LongTextMaxReturnLength = Nothing
           Me.MultiValueDelimiter = ";"c
           ' VB string literals do not treat backslash as an escape, so this is a single backslash
           ' character.
           Me.NestedValueDelimiter = "\"c
       End Sub

       Private _TrimMultiChoiceSubquery As Boolean
       Public Property TrimMultiChoiceSubquery() As Boolean
           Get
               Return _TrimMultiChoiceSubquery
           End Get
           Set(ByVal value As Boolean)
               _TrimMultiChoiceSubquery = value
           End Set
       End Property

       Private _DisplayChoicesAsHierarchy As Boolean
	Public Property DisplayChoicesAsHierarchy() As Boolean
           Get
               Return _DisplayChoicesAsHierarchy
           End Get
           Set(ByVal value As Boolean)
               _DisplayChoicesAsHierarchy = value
           End Set
       End Property


       Private _IncludeArtifactIDWithValues As Boolean
	Public Property IncludeArtifactIDWithValues() As Boolean
           Get
               Return _IncludeArtifactIDWithValues
           End Get
           Set(ByVal value As Boolean)
               _IncludeArtifactIDWithValues = value
           End Set
       End Property

       Private _IncludeSecuredObjects As Boolean
	Public Property IncludeSecuredObjects() As Boolean
           Get
               Return _IncludeSecuredObjects
           End Get
           Set(ByVal value As Boolean)
               _IncludeSecuredObjects = value
           End Set
       End Property

       ''' <summary>
       ''' Neither constructor sets this, so it is Nothing until a caller assigns it.
       ''' </summary>
       Private _MultiValueXmlOptions As MultiValueXmlRenderingOptions
	Public Property MultiValueXmlOptions() As MultiValueXmlRenderingOptions
           Get
               Return _MultiValueXmlOptions
           End Get
           Set(ByVal value As MultiValueXmlRenderingOptions)
               _MultiValueXmlOptions = value
           End Set
       End Property

       Private _NestedValueDelimiter As Char

       Public Property NestedValueDelimiter() As Char
           Get
               Return Me._NestedValueDelimiter
           End Get
           Set(ByVal value As Char)
               Me._NestedValueDelimiter = value
           End Set
       End Property

       Private _MultiValueDelimiter As Char
       Public Property MultiValueDelimiter() As Char
           Get
               Return Me._MultiValueDelimiter
           End Get
           Set(ByVal value As Char)
               Me._MultiValueDelimiter = value
           End Set
       End Property

       Private _LongTextTreatment As LongTextTransformType
       Public Property LongTextTreatment() As LongTextTransformType
           Get
               Return Me._LongTextTreatment
           End Get
           Set(ByVal value As LongTextTransformType)
               Me._LongTextTreatment = value
           End Set
       End Property

       ''' <summary>
       ''' Nullable lets "no limit given" be told apart from an explicit length of 0.
       ''' </summary>
       Private _LongTextMaxReturnLength As Nullable(Of Integer)
       Public Property LongTextMaxReturnLength() As Nullable(Of Integer)
           Get
               Return Me._LongTextMaxReturnLength
           End Get
           Set(ByVal value As Nullable(Of Integer))
               Me._LongTextMaxReturnLength = value
           End Set
       End Property
   End Class
