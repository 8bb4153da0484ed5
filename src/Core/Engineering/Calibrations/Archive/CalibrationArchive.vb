' Describes archive filters as a field name, a comparison operator and a value, and renders each
' operator either as wording or as a symbol. CalibrationArchive holds such filters in a
' non-generic SortedList, which it creates empty and lets callers replace. Neither class evaluates
' a filter. The operator renderings are pure lookups that hold no state.
Namespace Core.Engineering.Calibrations.Archive

    Public Class ArchiveFilter

        Public Enum FilterOperators
            ''' <summary>
            ''' Unknown is the first member, so its value is 0. That is the value any uninitialised
            ''' FilterOperators field or variable holds.
            ''' </summary>
            Unknown
            less_than_equal
            less_than
            equal
            not_equal
            greater_than
            greater_than_equal
            similar_to
            not_similar_to
        End Enum

        Private _field As String
        Public Property Field() As String
            Get
                Return _field
            End Get
            Set(ByVal Value As String)
                _field = Value
            End Set
        End Property

        Private _operator As FilterOperators
        Public Property FilterOperator() As FilterOperators
            Get
                Return _operator
            End Get
            Set(ByVal Value As FilterOperators)
                _operator = Value
            End Set
        End Property

        Private _value As String
        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal Value As String)
                _value = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts from empty strings rather than Nothing and from the Unknown operator. A new
        ''' filter therefore reads as blank and renders as "Unknown" or "??".
        ''' </summary>
        Sub New()
            Me.Field = ""
            Me.FilterOperator = FilterOperators.Unknown
            Me.Value = ""
        End Sub

        ''' <summary>
        ''' Only a format of exactly "short" (case-sensitive) selects the lowercase phrases. Any
        ''' other format, including Nothing, falls through to the title-case phrases. For example,
        ''' greater_than_equal gives "greater than or equal to" with "short" and "Greater Than Or
        ''' Equal To" with "long".
        ''' </summary>
        Public Shared Function GetFilterOperator(ByVal [operator] As FilterOperators, ByVal format As String) As String
            If format = "short" Then
                Select Case [operator]
                    Case FilterOperators.less_than_equal
                        Return "less than or equal to"
                    Case FilterOperators.less_than
                        Return "less than"
                    Case FilterOperators.equal
                        Return "equal to"
                    Case FilterOperators.not_equal
                        Return "not equal to"
                    Case FilterOperators.greater_than
                        Return "greater than"
                    Case FilterOperators.greater_than_equal
                        Return "greater than or equal to"
                    Case FilterOperators.similar_to
                        Return "similar to"
                    Case FilterOperators.not_similar_to
                        Return "not similar to"
                    ' Every Case in this block returns, so the title-case Select below is reached
                    ' only when format is not "short".
                    Case Else
                        Return "Unknown"
                End Select
            End If
            Select Case [operator]
                Case FilterOperators.less_than_equal
                    Return "Less Than Or Equal To"
                Case FilterOperators.less_than
                    Return "Less Than"
                Case FilterOperators.equal
                    Return "Equal To"
                Case FilterOperators.not_equal
                    Return "Not Equal To"
                Case FilterOperators.greater_than
                    Return "Greater Than"
                Case FilterOperators.greater_than_equal
                    Return "Greater Than Or Equal To"
                Case FilterOperators.similar_to
                    Return "Similar To"
                Case FilterOperators.not_similar_to
                    Return "Not Similar To"
                Case Else
                    Return "Unknown"
            End Select
        End Function

        ''' <summary>
        ''' Maps each operator to a compact symbol. Unknown and any value outside the enum give
        ''' "??", and not_similar_to is the only result with two tokens.
        ''' </summary>
        Public Shared Function GetFilterOperatorAsSymbol(ByVal [operator] As FilterOperators) As String
            Select Case [operator]
                Case FilterOperators.less_than_equal
                    Return "<="
                Case FilterOperators.less_than
                    Return "<"
                Case FilterOperators.equal
                    Return "="
                Case FilterOperators.not_equal
                    Return "<>"
                Case FilterOperators.greater_than
                    Return ">"
                Case FilterOperators.greater_than_equal
                    Return ">="
                Case FilterOperators.similar_to
                    Return "~"
                Case FilterOperators.not_similar_to
                    Return "not ~"
                Case Else
                    Return "??"
            End Select
        End Function

    End Class

    Public Class CalibrationArchive

        ''' <summary>
        ''' The non-generic SortedList keeps entries ordered by key, so keys must be comparable with
        ''' one another. Adding a key that already exists throws.
        ''' </summary>
        Private _filters As SortedList
        Public Property Filters() As SortedList
            Get
                Return _filters
            End Get
            Set(ByVal Value As SortedList)
                _filters = Value
            End Set
        End Property

        ''' <summary>
        ''' Creates the list up front, so Filters is never Nothing unless a caller assigns Nothing
        ''' through the setter.
        ''' </summary>
        Sub New()
            _filters = New SortedList
        End Sub

    End Class
End Namespace
