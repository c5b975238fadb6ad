/*
 * Holds the inputs for one comparison document run: a title, the outputs to render, the root
 * comparison pair, and a title and source for each side. The constructor checks every argument,
 * and the private setters keep the values fixed after that.
 */
using System;
using System.Collections.Generic;
using GarbeNix.CarbonFramework;
using GarbeNix.DocumentGen;

namespace ComparisonDocumentation
{
	class ComparisonDocumentRequest
	{
		public ComparisonDocumentRequest(
			string documentTitle,
			IEnumerable<DocumentationOutput> outputs,
			ICarbonComparisonPair rootPair,
			string leftTitle,
			string leftSource,
			string rightTitle,
			string rightSource)
		{
			// Empty strings are rejected like null, and both throw ArgumentNullException, as with
			// each string argument below.
			if (string.IsNullOrEmpty(documentTitle))
				throw new ArgumentNullException("documentTitle");

			if (outputs == null)
				throw new ArgumentNullException("outputs");

			if (rootPair == null)
				throw new ArgumentNullException("rootPair");

			if (string.IsNullOrEmpty(leftTitle))
				throw new ArgumentNullException("leftTitle");

			if (string.IsNullOrEmpty(leftSource))
				throw new ArgumentNullException("leftSource");

			if (string.IsNullOrEmpty(rightTitle))
				throw new ArgumentNullException("rightTitle");

			if (string.IsNullOrEmpty(rightSource))
				throw new ArgumentNullException("rightSource");

			DocumentTitle = documentTitle;
			// The outputs are copied into a new list, so later changes to the caller's collection
			// don't reach this request.
			Outputs = new List<DocumentationOutput>(outputs);
			RootPair = rootPair;

			LeftTitle = leftTitle;
			LeftSource = leftSource;

			RightTitle = rightTitle;
			RightSource = rightSource;
		}

		public string DocumentTitle { get; private set; }

		public string LeftSource { get; private set; }

		public string LeftTitle { get; private set; }

		public IList<DocumentationOutput> Outputs { get; private set; }

		public string RightSource { get; private set; }

		public string RightTitle { get; private set; }

		public ICarbonComparisonPair RootPair { get; private set; }
	}
}
