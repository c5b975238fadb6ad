/*
 * Immutable holder that pairs a text snapshot with the Irony parse tree built from it and the
 * errors found while parsing, and exposes all three through the IIronyParseData interface. The
 * error sequence is kept by reference, not copied.
 */
using System.Collections.Generic;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Parsing;
using Irony.Parsing;
using GarbeNix.LegiTest.Core.IronyIntegration;

namespace App.Validation
{
	internal class IronyParseData : IIronyParseData
	{
		private readonly IEnumerable<IParseError> _errors;
		private readonly ParseTree _parseTree;
		private readonly ITextSnapshot _snapshot;

		public IronyParseData(ITextSnapshot snapshot, ParseTree parseTree, IEnumerable<IronyParseError> errors)
		{
			_snapshot = snapshot;
			_parseTree = parseTree;
			_errors = errors;
		}

		public IEnumerable<IParseError> Errors
		{
			get
			{
				return _errors;
			}
		}

		public ParseTree ParseTree
		{
			get
			{
				return _parseTree;
			}
		}

		public ITextSnapshot Snapshot
		{
			get
			{
				return _snapshot;
			}
		}
	}
}
