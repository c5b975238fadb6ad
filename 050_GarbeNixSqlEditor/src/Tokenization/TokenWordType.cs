/*
 * Classifies each word or span the Sql editor tokenizes, from lexical pieces such as strings and
 * comments to clauses and resolved schema items. Explicit values split the members into ranges
 * starting at 0, 1000 and 2000, and some members carry a Noun attribute text.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Attributes;

namespace GarbeNix.SqlEditor.Tokenization {
	/// <summary>
	/// The types of words that are within the Sql editor.
	/// </summary>
	public enum TokenWordType {

		// A) Groupings
		Unknown,

		// B) Standard Word Types
		Assembly,
		Begin,
		CloseParenthesis,
		CommentDefault,
		CommentStart,
		CommentStringEnd,
		Constraint,
		Database,
		DataType,
		Default,
		EndRegionStart,
		End,
		DataSpace,
		Function,
		Go,
		HexNumber,
		Identifier,
		Index,
		FullTextObject,
		LineTerminator,
		MultilineCommentDefault,
		MultilineCommentEnd,
		MultilineCommentStart,
		Number,
		OpenParenthesis,
		[Noun("Operator")]
		Operator,
		ProgrammableObject,
		Punctuation,
		QuotedIdentifierStringEnd,
		QuotedIdentifierStringStart,
		RegionStart,
		[SuppressMessage("Microsoft.Naming", "CA1700:DoNotNameEnumValuesReserved", Justification = "Is correct.")]
		[Noun("Reserved Word")]
		ReservedWord,
		Schema,
		SecurityObject,
		Server,
		ServiceBrokerObject,
		StorageObject,
		StringDefault,
		StringEnd,
		StringStart,
		SystemProgrammableObject,
		SystemStorageObject,
		[Noun("System Function")]
		SystemVariable,
		User,
		UserSystemProgrammableObject,
		Variable,
		WhiteSpace,
		[Noun("DBCC Keyword")]
		DbccKeyword,
		DefaultClause,
		/// <summary>
		/// OverClause ends the implicit run at 50 (Unknown is 0, Assembly 1), so this range can
		/// take 949 more members before its values would reach 1000 and overlap the next range.
		/// </summary>
		OverClause,

		// C) New Word Types
		FunctionParameterList = 1000,

		/// <summary>
		/// Members here count up from the 1000 above, so this one is 1001 and OutputIntoClause ends
		/// at 1036; adding members to the first range leaves these values unchanged.
		/// </summary>
		SubQueryColumnAliasListClause,
		ReadWithClause,
		WriteWithClause,
		IndexWithClause,
		IncludeClause,
		GeographyGridWithClause,
		GeometryGridWithClause,

		SubQuery,
		ScalarSubQuery,
		MergeInsertColumnsClause,
		PivotInClause,
		UnpivotInClause,
		PivotClause,
		UnpivotClause,
		CorrelatedSubQuery,
		OptionClause,
		ValuesList,
		InsertTargetColumnsList,
		CteColumnsClause,
		CteSubQuery,
		DbccParameterList,

		TableSpecification,

		// Index Clause pieces
		IndexConstraintKeyList,
		IndexKeyList,

		ForeignKeyConstraintKeyList,
		ForeignKeyConstraintReferencedKeyList,
		BrokerPrioritySetClause,

		PartitionFunctionTypeClause,
		PartitionSchemeDestinationClause,

		GridsList,
		BoundingBoxList,

		// Service Broker CREATE SERVICE options
		ServiceContractClause,	// Applies to both QUEUE and SERVICE
		ActivationClause,		// Only applies to QUEUE

		// FULL TEXT INDEX 
		FullTextIndexColumnClause,
		FullTextIndexColumnDropClause,

		// Output into clause
		OutputIntoClause,

		/// <summary>
		/// Resetting to 2000 keeps this range's values fixed however the 1000 range grows, as long
		/// as that range stays below 2000; Value follows as 2001.
		/// </summary>
		[Noun("Keyword")]
		Keyword = 2000,
		[Noun("Value")]
		Value,
		[Noun("Lock Hint")]
		LockHint,
		[Noun("Option")]
		Option,
		[Noun("Built-in Function")]
		BuiltInFunction,

		[Noun("CTE Reference")]
		CteReference,
		[Noun("Property")]
		Property,
		[Noun("Column")]
		UpdateColumn,
		ClrMethod,
		ClrProperty,

		IndexOption,
		UnresolvedColumn,
		AmbiguousColumn,
		Alias,
		UnknownIdentifier,
		AllColumns,
		TempTable,
		TableVariable,

		Snippet,
		Shortcut,

		/// <summary>
		/// This member takes 2020 in the 2000 range, while the other full-text index column clauses
		/// sit at 1034 and 1035.
		/// </summary>
		FullTextIndexColumnAddClause,
	}
}
