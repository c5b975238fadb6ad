' Field bag that holds, for one input column, the settings of each cleansing action, grouped by
' action. For most actions it keeps both the DataCleansingActionParameter objects (the _P1, _P2
' fields) and typed values of their own, such as Regex objects, patterns, flags, limits and
' character arrays. A typed value and its paired parameter are separate fields, so changing a
' parameter's Value does not change the typed field. Every field starts at its type's default
' except TrimEx_Chars.
Imports NetCase
Imports System.Text.RegularExpressions

Namespace DataCleansingTransform
	Public Class TransformationCache

#Region " Generic Properties "

		Public InputDataColumnIndex As Integer

#End Region

#Region " Properties - ConvertBlankToNULL "

		Public ConvertBlankToNULL_DoCheckAfterTrim As Boolean
		Public ConvertBlankToNULL_P1_DoCheckAfterTrim As DataCleansingActionParameter

#End Region

#Region " Properties - ConvertBlankOrSpecifiedValueToUDV "

		Public ConvertBlankToUDV_DoCheckAfterTrim As Boolean
		''' <summary>
		''' Object-typed, so any boxed value or Nothing fits; ConvertNULLToUDV_ToValue and
		''' ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith are typed the same way.
		''' </summary>
		Public ConvertBlankToUDV_ToValue As Object

		Public ConvertBlankToUDV_P1_DoCheckAfterTrim As DataCleansingActionParameter
		Public ConvertBlankToUDV_P2_ToValue As DataCleansingActionParameter

#End Region

#Region " Properties - ConvertNULLToUDV "

		Public ConvertNULLToUDV_ToValue As Object

		Public ConvertNULLToUDV_P1_ToValue As DataCleansingActionParameter

#End Region

#Region " Properties - DateFormatChange "

		Public DateFormatChange_FromFormat As String
		Public DateFormatChange_ToFormat As String

		Public DateFormatChange_P1_FromFormat As DataCleansingActionParameter
		Public DateFormatChange_P2_ToFormat As DataCleansingActionParameter

		''' <summary>
		''' Separate flags for the input side and the output side, both False until set.
		''' </summary>
		Public DateFormatChange_IsInput_DateTime As Boolean
		Public DateFormatChange_IsOutput_DateTime As Boolean

#End Region

#Region " Properties - ProperCase "

		''' <summary>
		''' ProperCase keeps two typed fields, the NetCase object and a Boolean, next to seven
		''' parameters; the object is Nothing until assigned.
		''' </summary>
		Public ProperCase_NetCase_Obj As NetCase.NetCase
		Public ProperCase_UseSimpleProperCase As Boolean

		Public ProperCase_P1_Style As DataCleansingActionParameter
		Public ProperCase_P2_Convert_Irish_Surnames As DataCleansingActionParameter
		Public ProperCase_P3_Typographic_Apostrophe As DataCleansingActionParameter
		Public ProperCase_P4_Correct_Common_Misspell As DataCleansingActionParameter
		Public ProperCase_P5_Alphanumeric_Upper As DataCleansingActionParameter
		Public ProperCase_P6_No_Vowels_Upper As DataCleansingActionParameter
		Public ProperCase_P7_Ignore_Mixed_Case As DataCleansingActionParameter

#End Region

#Region " Properties - MakeStringAlphaNumeric "

		''' <summary>
		''' No parameter field matches the Regex or its pattern; Action pairs with P1 and
		''' ReplacementValue with P2.
		''' </summary>
		Public AlphaNumericAction_RegX_Obj As Regex
		Public AlphaNumericAction_RegX_Pattern As String
		Public AlphaNumericAction_Action As AlphaNumericActionEnum
		Public AlphaNumericAction_ReplacementValue As String

		Public AlphaNumericAction_P1_Action As DataCleansingActionParameter
		Public AlphaNumericAction_P2_ReplacementValue As DataCleansingActionParameter

#End Region

#Region " Properties - ReplaceSpecifiedCharactersOrWords "

		''' <summary>
		''' Two parameters, search characters and search words, sit beside a single pattern string.
		''' Replacement value, ignore-case and maximum replacements pair one-to-one with P3 to P5.
		''' </summary>
		Public ReplaceSpecifiedCharactersOrWords_RegX_Obj As Regex
		Public ReplaceSpecifiedCharactersOrWords_RegX_Pattern As String
		Public ReplaceSpecifiedCharactersOrWords_ReplacementValue As String
		Public ReplaceSpecifiedCharactersOrWords_IgnoreCase As Boolean
		Public ReplaceSpecifiedCharactersOrWords_MaximumReplacements As Integer

		Public ReplaceSpecifiedCharactersOrWords_P1_SearchChars As DataCleansingActionParameter
		Public ReplaceSpecifiedCharactersOrWords_P2_SearchWords As DataCleansingActionParameter
		Public ReplaceSpecifiedCharactersOrWords_P3_ReplacementValue As DataCleansingActionParameter
		Public ReplaceSpecifiedCharactersOrWords_P4_IgnoreCase As DataCleansingActionParameter
		Public ReplaceSpecifiedCharactersOrWords_P5_MaximumReplacements As DataCleansingActionParameter

#End Region

#Region " Properties - Trim "

		''' <summary>
		''' Each trim variant keeps its own character array next to its parameter; the arrays are
		''' Nothing until assigned.
		''' </summary>
		Public TrimAny_Chars As Char()
		Public TrimAny_P1 As DataCleansingActionParameter

		Public TrimAnyStart_Chars As Char()
		Public TrimAnyStart_P1 As DataCleansingActionParameter

		Public TrimAnyEnd_Chars As Char()
		Public TrimAnyEnd_P1 As DataCleansingActionParameter

		''' <summary>
		''' Only field with an initializer: space, tab, line feed, carriage return and vertical tab,
		''' as codes 32, 9, 10, 13 and 11. It has no paired parameter, and each instance gets its
		''' own array.
		''' </summary>
		Public TrimEx_Chars As Char() = New Char() {Chr(32), Chr(9), Chr(10), Chr(13), Chr(11)}

		Public TrimStart_Chars As Char()
		Public TrimStart_P1 As DataCleansingActionParameter

		Public TrimEnd_Chars As Char()
		Public TrimEnd_P1 As DataCleansingActionParameter

#End Region

#Region " Properties - ConvertBadDateTimeToSpecifiedValue "

		Public ConvertBadDateTimeToSpecifiedValue_DateFormat As String
		Public ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith As Object

		Public ConvertBadDateTimeToSpecifiedValue_P1_DateFormat As DataCleansingActionParameter
		Public ConvertBadDateTimeToSpecifiedValue_P2_ReplaceBadDateWith As DataCleansingActionParameter

#End Region

#Region " Properties - RegXReplace "

		''' <summary>
		''' Apart from the Regex object, the four typed values pair one-to-one with P1 to P4.
		''' </summary>
		Public RegXReplace_RegX_Obj As Regex
		Public RegXReplace_RegX_Pattern As String
		Public RegXReplace_ReplacementValue As String
		Public RegXReplace_IgnoreCase As Boolean
		Public RegXReplace_MaximumReplacements As Integer

		Public RegXReplace_P1_RegX_Pattern As DataCleansingActionParameter
		Public RegXReplace_P2_ReplacementValue As DataCleansingActionParameter
		Public RegXReplace_P3_IgnoreCase As DataCleansingActionParameter
		Public RegXReplace_P4_MaximumReplacements As DataCleansingActionParameter

#End Region

#Region " Properties - RegXExtract "

		''' <summary>
		''' Apart from the Regex object, the six typed values pair one-to-one with P1 to P6:
		''' pattern, placeholder, ignore-case, no-match value, separator and maximum match.
		''' </summary>
		Public RegXExtract_RegX_Obj As Regex
		Public RegXExtract_RegX_Pattern As String
		Public RegXExtract_Extract_Placeholder As String
		Public RegXExtract_IgnoreCase As Boolean
		Public RegXExtract_NoMatchValue As String
		Public RegXExtract_Separator As String
		Public RegXExtract_MaximumMatch As Integer

		Public RegXExtract_P1_RegX_Pattern As DataCleansingActionParameter
		Public RegXExtract_P2_Extract_Placeholder As DataCleansingActionParameter
		Public RegXExtract_P3_IgnoreCase As DataCleansingActionParameter
		Public RegXExtract_P4_NoMatchValue As DataCleansingActionParameter
		Public RegXExtract_P5_Separator As DataCleansingActionParameter
		Public RegXExtract_P6_MaximumMatch As DataCleansingActionParameter

#End Region

	End Class

End Namespace
