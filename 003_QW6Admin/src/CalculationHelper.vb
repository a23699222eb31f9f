Imports Lorvilor.QualityWindow.Domain
Imports System.Text.RegularExpressions

Public Class CalculationHelper

	''' <summary>
	'''		Determines if <paramref name="calculation"/> contains a variable reference
	'''		which matches <paramref name="variableNumber"/>.  The expression is optionally
	'''		expanded into indivigual variable references by the <paramref name="expandRanges"/>
	'''		parameter.
	''' </summary>
	''' <remarks>
	'''		ContainsVariable is optimized for performance and should be used in any
	'''		Nhibernate search criteria evaluations.  Performance is achieved in two ways: 1) By
	'''		eliminating subpatterns from the regex search (Group functionality), and by not 
	'''		specifying the RightToLeft Regex option.
	'''		
	'''		For more details, see: 
	'''		http://www.codeproject.com/KB/recipes/RegExPerformance.aspx
	'''		
	'''		The search algorithm can be reviewed here: http://stackoverflow.com/questions/3249464/a-good-regex-to-match-exact-words
	''' </remarks>
	Public Shared Function ContainsVariable(ByVal calculation As String, ByVal variableNumber As Integer, ByVal expandRanges As Boolean) As Boolean
		Dim formula As String = ""
		' The \b boundaries keep V1 from matching inside V10 or AV1; IgnoreCase lets v1 match too.
		Dim searchPattern As String = String.Format("\bV{0}\b", variableNumber.ToString)
        Dim isMatch As Boolean = False
        Dim rx As Regex

		If (String.IsNullOrEmpty(calculation)) Then
			Return False
		End If
		Try
			If (expandRanges) Then
				formula = Expand(calculation)
			Else
				' Without expansion a range such as V1..V4 matches only its end points, V1 and V4,
				' not V2 or V3.
				formula = calculation.Replace(" ", "")
			End If
			' Note: Do not use the RightToLeft Regex option as it is intended to be used with 
			' an infinite or open ended String start point, not a defined start point.
            rx = New Regex(searchPattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline _
                   Or RegexOptions.CultureInvariant)
            isMatch = rx.IsMatch(formula)
        Catch ex As Exception
			Throw ex
		End Try

		Return isMatch
    End Function

    ''' <summary>
    '''		Replaces the old variable number with the new variable number within the
    '''		expression and returns the saved expression.  
    ''' </summary>
    ''' <remarks>
    '''		This function works by expanding any variable ranges prior to replacement and 
    '''		compacting or compressing any ranges in which a sequence can be detected.
    ''' </remarks>
    Public Shared Function ReplaceVariable(ByVal calculation As String, ByVal oldVariable As Integer, ByVal newVariable As Integer) As String
        Dim formula As String
        Dim searchPattern As String = String.Format("\bV{0}\b", oldVariable.ToString)

        If (String.IsNullOrEmpty(calculation)) Then
            Return calculation
        End If
        Try
            ' Expansion comes first so a variable inside a range is found: replacing 2 with 9 in
            ' V1..V4 works on V1,V2,V3,V4. The result is upper-cased, spaceless and recompressed,
            ' so its form can differ from the input.
            formula = Expand(calculation)
            ' Note: Do not use the RightToLeft Regex option as it is intended to be used with 
            ' an infinite or open ended String start point, not a defined start point.
            Dim rx As New Regex(searchPattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline _
                   Or RegexOptions.CultureInvariant)
            formula = rx.Replace(formula, "V" & newVariable.ToString)
        Catch ex As Exception
            Throw ex
        End Try

        Return Compress(formula)
    End Function

    ''' <summary>
    '''		Replaces the variable names stored in the dictionary as a keys with the 
    '''		values provided in the same dictionary.
    ''' </summary>
    ''' <remarks>
    '''		Each variable reference found in the expression is replaced with the
    '''		value stored for it in the dictionary.
    ''' </remarks>
    Public Shared Function ReplaceVariables(ByVal calculation As String, ByVal variables As IDictionary(Of String, String)) As String
        Dim formula As String
        ' Keys are looked up by the matched text as written, so v1 in the formula finds key V1
        ' only if the dictionary's comparer ignores case.
        Dim searchPattern As String = "\bV\d+\b"
        Dim rx As Regex
        Dim m As Match
        Dim nonOverlappingIndex As Integer = 0

        If (String.IsNullOrEmpty(calculation)) Then
            Return calculation
        End If
        Try
            formula = calculation

            ' Note: Do not use the RightToLeft Regex option as it is intended to be used with 
            ' an infinite or open ended String start point, not a defined start point.
            rx = New Regex(searchPattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline _
                   Or RegexOptions.CultureInvariant)
            m = rx.Match(formula, nonOverlappingIndex)

            Do While m.Success
                If (variables.ContainsKey(m.Value)) Then
                    ' Replaces only the first match at or after nonOverlappingIndex, which is m.
                    ' The value is a regex replacement string, so a $ in it is read as a
                    ' substitution.
                    formula = rx.Replace(formula, variables(m.Value), 1, nonOverlappingIndex)
                    ' The next search starts right after the value put in, whatever its length.
                    nonOverlappingIndex = m.Index + variables(m.Value).Length
                Else
                    nonOverlappingIndex = m.Index + m.Length
                End If
                m = rx.Match(formula, nonOverlappingIndex)
            Loop
        Catch ex As Exception
            Throw ex
        End Try

        Return formula
    End Function

#Region " Extract Related Functions "

	''' <summary>
	'''		Extract all variables in <paramref name="calculation"/>, including
	'''		those that make up a variable range, such as V1...V4
	''' </summary>
	''' <param name="calculation">The calculation to extract variables from</param>
	Public Shared Function ExtractVariables(ByVal calculation As String) As String()
		Return ExtractVariables(calculation, True)
	End Function
	''' <summary>
	'''		Extracts all variables from <paramref name="calculation"/>.  If 
	'''		<paramref name="expandRanges"/> is set to true, variable ranges 
	'''		such as V1...V4 are expanded into variables V1, V2, V3, V4.  
	'''	</summary>
	''' <param name="calculation">The calculation to extract variables from</param>
	''' <param name="expandRanges">True to expand range expressions into individual variables</param>
	Public Shared Function ExtractVariables(ByVal calculation As String, ByVal expandRanges As Boolean) As String()
		' No word boundaries here, so AV1 yields V1. Duplicates are kept in order of appearance,
		' and without expansion the original case is kept.
		Dim varPattern As String = "V\d+"
		Dim formula As String
		Dim rx As Regex
		Dim m As Match
		Dim variables As New List(Of String)()

		If (String.IsNullOrEmpty(calculation)) Then
			Return New String() {}
		End If

		If (expandRanges) Then
			formula = Expand(calculation)
		Else
			formula = calculation
		End If

		rx = New Regex(varPattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
		m = rx.Match(formula)

		While m.Success
			variables.Add(m.Value)
			m = m.NextMatch()
		End While

		Return variables.ToArray()
	End Function

#End Region

#Region " Validate Function "

	''' <summary>
	'''		Validates the <paramref name="calculation"/>, throwing a <see cref="ValidationException"/> should there be any issues detected.  Validations include the following:
	''' </summary>
	''' <remarks>
	'''		<list type="number">
	'''			<item>Validation of function syntax (i.e. @SD, @SD%OOL, @UCL etc.)</item>
	'''			<item>Validation of variable range syntax (i.e. V1...V4)</item>
	'''			<item>Matching of parenthesis and angle brackets</item>
	'''		</list>
	''' </remarks>
	Public Shared Sub Validate(ByVal calculation As String)

		Dim expPattern As String = "\@[a-z\%]*"
		' Flags every range form other than exactly two dots: V1V4, V1.V4 and V1...V4 all fail,
		' while V1..V4 passes.
		Dim rangePattern As String = "(V\d+\.??V\d+)|(V\d+\.{3,}V\d+)"
		Dim m As Match
		Dim index As Integer = -1
		Dim errIndex As Integer = -1
		Dim openAngle As Integer = 0
		Dim openParen As Integer = 0
		Dim TOKEN As String = ""

		' An empty string is rejected with ArgumentNullException as well as null.
		If (String.IsNullOrEmpty(calculation)) Then
			Throw New ArgumentNullException("calculation")
		End If

		Dim formula As String = calculation.Replace(" ", "")
		Try

			Dim sortedFunctionNames As New Collections.Specialized.StringCollection()
			sortedFunctionNames.AddRange(New String() {"@ABS", "@ATAN", "@AVG", "@CASE", "@CHOOSE", _
				"@COMPLYCL%", "@COMPLYSL%", "@COS", "@COUNT", "@DAY", "@DOW", "@EXP", "@FRACTION", _
				"@HOUR", "@IF", "@INT", "@ISNA", "@JULIAN", "@LCL", "@LN", "@LOG", "@LSL", "@MAVG", _
				"@MAX", "@MC%OOL", "@MCOUNT", "@MCPK", "@MCR", "@MINUTE", "@MIN", "@MMAX", "@MMIN", _
				"@MO%OOL", "@MOD", "@MONTH", "@MPREV", "@MRANGE", "@MSD", "@MSUM", "@MTZ", "@NA", _
				"@OCTRL", "@OCTRL%", "@OSPEC", "@OSPEC%", "@PI", "@POP", "@RANGE", "@RULE", "@RULE%", _
				"@SD", "@SECOND", "@SGN", "@SIN", "@SQRT", "@SUM", "@TAN", "@TARGET", "@TIMEDIFF", _
				"@UCL", "@USL", "@XBAR", "@YEAR"})

			'	Validate all expression functions occur in the list of variable functions
			Dim rx As New Regex(expPattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant)
			m = rx.Match(formula)

			While m.Success
				' A token is @ plus the letters and % signs after it; upper-cased, it must
				' equal one entry exactly, since StringCollection.Contains is case-sensitive.
				If (Not sortedFunctionNames.Contains(m.Value.ToUpper())) Then
					Throw New ValidationException(String.Format("Unrecognized formula expression '{0}' at position {1}.", m.Value, m.Index))
				End If
				m = m.NextMatch()
			End While

			'	Validate all variable ranges are of correct syntax
			Dim rx2 As New Regex(rangePattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant)
			m = rx2.Match(formula)
			If (m.Success) Then
				Throw New ValidationException(String.Format("Syntax error in formula variable range expression '{0}' at position {1}.", m.Value, m.Index))
			End If

			' A closing ] or ) with nothing open fails at once at that position, so neither count
			' can drop below zero.
			For index = 0 To formula.Length - 1
				TOKEN = formula.Substring(index, 1)
				If (TOKEN = "[") Then
					openAngle += 1
				ElseIf (TOKEN = "(") Then
					openParen += 1
				ElseIf (TOKEN = "]") Then
					If (openAngle <= 0) Then
						Throw New ValidationException(String.Format("Unexpected character ']' at position {0}.", index))
					Else
						openAngle -= 1
					End If
				ElseIf (TOKEN = ")") Then
					If (openParen <= 0) Then
						Throw New ValidationException(String.Format("Unexpected character ')' at position {0}.", index))
					Else
						openParen -= 1
					End If
				End If
			Next

			If (openAngle > 0) Then
				errIndex = formula.LastIndexOf("]") - 1
				If (errIndex <> -1) Then
					Throw New ValidationException(String.Format("Missing ']' in formula expression at position {0}.", errIndex))
				End If
			ElseIf (openAngle < 0) Then
				errIndex = formula.LastIndexOf("[") + 1
				If (errIndex <> -1) Then
					Throw New ValidationException(String.Format("Missing '[' in formula expression at position {0}.", errIndex))
				End If
			End If

			If (openParen > 0) Then
				errIndex = formula.LastIndexOf(")") - 1
				If (errIndex <> -1) Then
					Throw New ValidationException(String.Format("Missing ')' in formula expression at position {0}.", errIndex))
				End If
			ElseIf (openParen < 0) Then
				errIndex = formula.LastIndexOf("(") + 1
				If (errIndex <> -1) Then
					Throw New ValidationException(String.Format("Missing '(' in formula expression at position {0}.", errIndex))
				End If
			End If

		Catch ex As Exception
			Throw ex
		End Try
	End Sub

#End Region

#Region " Expand Function "

	''' <summary>
	'''		Expand variable ranges established with V1, V2, etc. into
	'''		individual variables, i.e. V1..V4 is expanded to V1,V2,V3,V4
	''' </summary>
	''' <param name="calculation"></param>
	Public Shared Function Expand(ByVal calculation As String) As String

		' Only exactly two dots form a range: V2..V5 becomes V2,V3,V4,V5, while V2...V5 is left as
		' it is.
		Dim pattern As String = "V\d+\.{2}V\d+"
		Dim rx As Regex
		Dim formula As String
		Dim index As String = ""
		Dim condition As String = ""
		Dim m As Match

		If (String.IsNullOrEmpty(calculation)) Then
			Return calculation
		End If

		Try
			' Spaces are dropped and the whole formula upper-cased, function names included,
			' before matching.
			formula = calculation.Replace(" ", "").ToUpper()
			Dim builder As New Text.StringBuilder()

			' Note: Do not use the RightToLeft Regex option as it is intended to be used with 
			' an infinite or open ended String start point, not a defined start point.
			rx = New Regex(pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant)
			m = rx.Match(formula)

			While (m.Success)
				' strip off the beginning variable number
				index = m.Value.Substring(0, m.Value.IndexOf("."))
				' strip off the ending variable number
				condition = m.Value.Substring(index.Length + 2)
				builder.Clear()
				' A bound beyond Integer range throws OverflowException. If start exceeds end the
				' range gives the same variables as written the other way round.
				Dim start As Integer = Integer.Parse(index.Substring(1), System.Globalization.NumberStyles.Integer)
				Dim [end] As Integer = Integer.Parse(condition.Substring(1), System.Globalization.NumberStyles.Integer)
				For i As Integer = Math.Min(start, [end]) To Math.Max(start, [end])
					builder.AppendFormat("V{0},", i.ToString)
				Next
				formula = formula.Remove(m.Index, m.Length).Insert(m.Index, builder.ToString.Trim(",")) ' Remove trailing comma
				' The search restarts from the beginning because each replacement changes the
				' formula's length and positions.
				m = rx.Match(formula)
			End While
		Catch ex As Exception
			Throw ex
		End Try

		Return formula
	End Function

#End Region

#Region " Compress Function "

	''' <summary>
	'''		Compress &amp; condense variable sets in <paramref name="calculation"/>
	'''		into variable ranges established with V1, V2, etc. to V1..V4 with
	'''		the exception of variable sets that are inside order sensitive functions,
	'''		such as [A100, @MAX,V1,V2,V3,V4..[A200,@SIN,..V8]]
	''' </summary>
	''' <param name="calculation"></param>
	Public Shared Function Compress(ByVal calculation As String) As String

		Dim sIndex As Integer = 0
		Dim eIndex As Integer = 0
		Dim runStart As Integer = 0
		Dim runEnd As Integer = 0
		Dim length As Integer = 0
		Dim m As Match
		Dim allow As Boolean = False
		Dim vList As New List(Of Integer)()
		Dim formula As String = ""
		Dim deslist As String = ""
		Dim buff As Text.StringBuilder
		Dim index As Integer = 0

		If (String.IsNullOrEmpty(calculation)) Then
			Return calculation
		End If

		formula = calculation.Replace(" ", "").ToUpper()
		buff = New Text.StringBuilder(formula.Length)

		' Scans for runs of V<n> joined by commas. A run of three or more outside an
		' order-sensitive function is sorted and rewritten: V3,V1,V2,V4 becomes V1..V4 and
		' V5,V1,V3 becomes V1,V3,V5. Runs of one or two stay unchanged.
		Do
			If (formula.Substring(eIndex, 1) = "V") Then
				sIndex = 0
				length = 1

				While ((eIndex + length) < formula.Length)
					If (Char.IsDigit(formula.Substring(eIndex + length, 1))) Then
						sIndex = length
						length += 1
					Else
						Exit While
					End If
				End While

				If (sIndex > 0) Then
					If ((eIndex + sIndex + 1) < (formula.Length - 1)) Then
						m = New Regex(",V").Match(formula, eIndex + sIndex + 1)

						' Followed directly by ,V the run continues; runStart keeps where the run
						' began.
						If (m.Success AndAlso (m.Index = (eIndex + sIndex + 1))) Then
							If (vList.Count = 0) Then
								runStart = eIndex
							End If
							vList.Add(Integer.Parse(formula.Substring(eIndex + 1, sIndex)))
							allow = False
							runEnd = eIndex + 1 + sIndex
						Else
							m = New Regex("\.{2}").Match(formula, eIndex + sIndex + 1)

							' A variable followed by .. starts an existing range and is not added
							' to the run, which it ends.
							If (Not m.Success OrElse (m.Index <> (eIndex + sIndex + 1))) Then
								vList.Add(Integer.Parse(formula.Substring(eIndex + 1, sIndex)))
								allow = True
								runEnd = eIndex + 1 + sIndex
							Else
								vList.Clear()
							End If
						End If
					Else
						vList.Add(Integer.Parse(formula.Substring(eIndex + 1, sIndex)))
						allow = True
						runEnd = eIndex + 1 + sIndex
					End If

					' The Count > 2 test also keeps vList(index + 1) below within range.
					If (allow AndAlso vList.Count > 2 AndAlso Not IsInsideOrderSensitiveFunction(formula, runStart)) Then
						vList.Sort()
						Dim oldIndex = 0
						index = 0
						deslist = ""

						Do
							If (vList(index) + 1 <> vList(index + 1)) Then
								If ((index - oldIndex) > 2) Then
									deslist &= "V" & vList(oldIndex) & "..V" & vList(index) & ","
								Else
									For x As Integer = oldIndex To index
										deslist &= "V" & vList(x) & ","
									Next
								End If

								oldIndex = index + 1
							End If
							index += 1
						Loop While index <> (vList.Count - 1)

						If ((index - oldIndex) >= 2) Then
							deslist &= "V" & vList(oldIndex) & "..V" & vList(index)
						Else
							For x As Integer = oldIndex To index
								If (x <> index) Then
									deslist &= "V" & vList(x) & ","
								Else
									deslist &= "V" & vList(x)
								End If
							Next
						End If

						deslist = deslist.Trim(",")
						buff.Clear()
						buff.Append(formula.Substring(0, runStart))
						buff.Append(deslist)
						buff.Append(formula.Substring(runEnd, formula.Length - runEnd))

						formula = buff.ToString()
						' Scanning resumes after the rewritten text; runStart and runEnd bounded the
						' original run.
						eIndex = runStart + deslist.Length
						allow = False
						vList.Clear()
					Else
						' Skip the digits already read so they are not scanned again.
						If (eIndex < runEnd) Then
							eIndex = runEnd
						End If

						If (allow) Then
							vList.Clear()
							allow = False
						End If
					End If
				End If
			End If

			eIndex += 1
		Loop While eIndex < (formula.Length - 1)

		Return formula
	End Function

	''' <summary>
	'''		Returns true if the current index is inside a function that is order sensitive
	''' </summary>
	Private Shared Function IsInsideOrderSensitiveFunction(ByVal pCalculation As String, ByVal pPosition As Integer) As Boolean

		Dim _stack As New List(Of String)

		Dim i As Integer = 0
		Dim j As Integer = 0
		Dim sToken As String = ""

		' scan the string up to the current position
		For i = 0 To pPosition - 1
			' Each [ opens the function named by the letters, digits, @ and % just before it, with
			' @ removed, so @IF[ pushes IF. Each ] closes the latest one, and a ] with nothing
			' open is ignored.
			If pCalculation.Chars(i) = "["c Then
				' For safety, just in case the user enters something like 
				' 8[. Unusual, but we don't want to accidentally truncate.
				' We want sToken = "" in this case
				j = i - 1
				Do While j >= 0
					If Char.IsLetterOrDigit(pCalculation.Chars(j)) _
						OrElse pCalculation.Chars(j) = "@"c OrElse pCalculation.Chars(j) = "%"c Then
						j -= 1
					Else
						Exit Do
					End If
				Loop
				sToken = pCalculation.Substring(j + 1, i - j - 1)
				sToken = sToken.TrimStart("@")
				_stack.Add(sToken)
			ElseIf pCalculation.Chars(i) = "]"c Then
				If _stack.Count > 0 Then
					_stack.RemoveAt(_stack.Count - 1)
				End If
			End If
		Next

		If _stack.Count = 0 Then
			Return False
		End If

		' Because we don't have the complete structure when we are performing
		' a live edit on a formula, we will just look at the immediate function
		' to see if we are inside a function that is order sensitive.
		sToken = _stack(_stack.Count - 1)
		' Names are compared upper-case and exact, which holds because Compress upper-cases the
		' formula before calling this.
		Return (sToken = "TIMEDIFF" OrElse _
		 sToken = "IF" OrElse _
		 sToken = "CHOOSE" OrElse _
		 sToken = "CASE" OrElse _
		 sToken = "MOD" OrElse _
		 sToken = "MPREV")

	End Function


#End Region

#Region " Formula Helpers "

	Private Shared _formulas As FormulaEntryCollection

	Public Shared ReadOnly Property Formulas As FormulaEntryCollection

		Get
			' Created on first use and then shared by all callers.
			If (_formulas Is Nothing) Then
				_formulas = New FormulaEntryCollection()
			End If
			Return _formulas
		End Get

	End Property

	''' <summary>
	'''		Finds the first formula start that begins with the substring provided in 
	'''		<paramref name="findText"/>
	''' </summary>
	Public Shared Function FindFormala(ByVal findText As String) As Integer

		For i As Integer = 0 To Formulas.Count - 1
			' Case-insensitive prefix match. An empty findText matches the first entry, Nothing
			' throws ArgumentNullException, and no match returns -1.
			If (Formulas(i).Method.StartsWith(findText, StringComparison.InvariantCultureIgnoreCase)) Then
				Return i
			End If
		Next

		Return -1
	End Function

#End Region

End Class
