/*
 * Builds CodeDOM for generated test methods and collects the runtime types that a CodeDOM tree
 * refers to. CreateContainerTestMethod asks the container for a named helper method, comments it,
 * and seeds it with a BeforeTestElement preamble that can cancel the rest of the method through a
 * ref flag. AddCoreMethodCall appends a tracker call that runs an element or an assertion,
 * identified by its id and name. TypeExtractor walks a namespace and resolves each type reference
 * name against the assemblies loaded in the current app domain. It keeps the distinct types it
 * finds and their assemblies.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Security.Permissions;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core;
using GarbeNix.Common;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.CodeGeneration;

namespace App.TestGeneration{
internal static partial class TestCallGenerator
{
#region Public
	public static CodeMemberMethod CreateContainerTestMethod<T>(
		ITestGroupContainer testGroupContainer,
		T source,
		string testName,
		IGenerationContext context) 
		where T : ITestElement
	{
		if(testGroupContainer == null)
		{
			throw new ArgumentNullException(nameof(testGroupContainer));
		}
		if(source == null)
		{
			throw new ArgumentNullException(nameof(source));
		}
		if(testName == null)
		{
			throw new ArgumentNullException(nameof(testName));
		}
		if(context == null)
		{
			throw new ArgumentNullException(nameof(context));
		}
		// The helper name joins the test name and the source name with an underscore, so test
		// "Login" and step "Open" give "Login_Open".
		var method = testGroupContainer.CreateAncillaryMethod(
            $"{testName}_{source.Name}", context);
		method.Comments.Add(new CodeCommentStatement(string.Format(
            CultureInfo.CurrentCulture, GenerationResources.TestGroupContainer_Implementation_for_step__0__for__1_, 
            source.Name, testName)));

		// The cancel preamble goes in before the method is returned, so statements the caller
		// appends later run only when BeforeTestElement leaves cancel false.
		AddBeforeTestCall(source, testName, context, method);

		return method;
	}
	public static void AddCoreMethodCall<T>(T source, CodeStatementCollection statements, TestStepType stepType, CodeExpression methodReference)
		where T : INamedComponent, IGenerationSource
	{
		if(source == null)
		{
			throw new ArgumentNullException(nameof(source));
		}
		if(statements == null)
		{
			throw new ArgumentNullException(nameof(statements));
		}
		if(methodReference == null)
		{
			throw new ArgumentNullException(nameof(methodReference));
		}

		// CodeDOM has no Guid literal, so the id is emitted as new Guid("...") from its "D" text;
		// invariant culture keeps that text independent of the machine's culture.
		var uniqueIdExpression = new CodeObjectCreateExpression(typeof(Guid),
			new CodePrimitiveExpression(source.UniqueId.ToString("D", CultureInfo.InvariantCulture)));

		var nameExpression = new CodePrimitiveExpression(source.Name);

		// Assertions go to RunAssert, which takes no step type, so stepType is ignored in this
		// branch.
		if(source is ITestAssertion)
		{
			statements.Add(new CodeMethodInvokeExpression(TestStateTracker.FieldReference, nameof(ITestStateTracker.RunAssert), uniqueIdExpression, nameExpression, methodReference));
		}
		else
		{
			// The step type is emitted as a static member reference by enum name, e.g.
			// TestStepType.Name, not as a numeric value.
			var stepTypeExpression = new CodePropertyReferenceExpression(new CodeTypeReferenceExpression(typeof(TestStepType)),
                Enum.GetName(typeof(TestStepType), stepType));
			statements.Add(new CodeMethodInvokeExpression(TestStateTracker.FieldReference, nameof(ITestStateTracker.RunElement), uniqueIdExpression, nameExpression, stepTypeExpression, methodReference));
		}
	}
	public static void AddBeforeTestCall<T>(
		T source,
		string testName,
		IGenerationContext context,
		CodeMemberMethod method)
		where T : INamedComponent, IGenerationSource
	{
		if(source == null)
		{
			throw new ArgumentNullException("source");
		}
		if(testName == null)
		{
			throw new ArgumentNullException("testName");
		}
		if(context == null)
		{
			throw new ArgumentNullException("context");
		}
		if(method == null)
		{
			throw new ArgumentNullException("method");
		}

		// The local must be declared before the call below passes it by ref.
		method.Statements.Add(new CodeVariableDeclarationStatement(typeof(bool), "cancel", new CodePrimitiveExpression(false)));


		// A null target object makes the generated call an unqualified BeforeTestElement(...),
		// resolved against the generated class itself.
		var beforeTestElementCall = new CodeMethodInvokeExpression
		{
			Method = new CodeMethodReferenceExpression(null, "BeforeTestElement"),
		};

		beforeTestElementCall.Parameters.Add(new CodePrimitiveExpression(testName));
		beforeTestElementCall.Parameters.Add(new CodePrimitiveExpression(source.Name));
		beforeTestElementCall.Parameters.Add(context.TestResources.FieldReferenceExpression);
		beforeTestElementCall.Parameters.Add(new CodeDirectionExpression(FieldDirection.Ref, new CodeVariableReferenceExpression("cancel")));

		method.Statements.Add(new CodeExpressionStatement(beforeTestElementCall));

		// When the preamble sets cancel to true, the generated method returns before reaching any
		// statement added after this one.
		var cancelCondition = new CodeConditionStatement(new CodeVariableReferenceExpression("cancel"));
		method.Statements.Add(cancelCondition);
		cancelCondition.TrueStatements.Add(new CodeMethodReturnStatement());

		// The empty snippet emits a blank line that separates the preamble from the statements
		// that follow it.
		method.Statements.Add(new CodeSnippetStatement(String.Empty));
	}
#endregion Public
}
}
namespace GarbeNix.LegiTest.CodeGeneration.Helper{
	/// <summary>
	/// Simple uptype for types that are defined in code DOM.
	/// </summary>
	/// <seealso cref="GarbeNix.LegiTest.CodeGeneration.Helper.CodeDomVisitor" />
	public class TypeExtractor : CodeDomVisitor
	{
		/// <summary>
		/// Sets keep each type and assembly once, however many references name them; they are never
		/// cleared, so repeated CollectFrom calls accumulate results.
		/// </summary>
		private readonly HashSet<Type> _types = new HashSet<Type>();
		private readonly HashSet<Assembly> _assemblies = new HashSet<Assembly>();

		/// <summary>
		/// Gets the types.
		/// </summary>
		/// <value>
		/// The types.
		/// </value>
		public IEnumerable<Type> Types
		{
			get { return _types; }
		}

		/// <summary>
		/// Gets the assemblies.
		/// </summary>
		/// <value>
		/// The assemblies.
		/// </value>
		public IEnumerable<Assembly> Assemblies
		{
			get { return _assemblies; }
		}

		public void CollectFrom(CodeNamespace @namespace)
		{
			Visit(@namespace);
		}

		/// <summary>
		/// Assemblies are scanned in load order and the first one that defines the full name wins;
		/// the result is null when none of them does.
		/// </summary>
		private static Type GetType(string resolvedType)
		{
			return AppDomain.CurrentDomain.GetAssemblies()
				.Select(assembly => assembly.GetType(resolvedType))
				.FirstOrDefault(type => type != null);
		}

		/// <summary>
		/// Both the reference's own base type and, for arrays, the element's base type are
		/// resolved; names that resolve to no loaded type are skipped, and the base visitor then
		/// continues the walk.
		/// </summary>
		protected override void Visit(CodeTypeReference element)
		{
			if(element != null)
			{
				var type = GetType(element.BaseType);
				if(type != null)
				{
					_types.Add(type);
					_assemblies.Add(type.Assembly);
				}

				if(element.ArrayElementType != null)
				{
					type = GetType(element.ArrayElementType.BaseType);
					if(type != null)
					{
						_types.Add(type);
						_assemblies.Add(type.Assembly);
					}
				}
			}

			base.Visit(element);
		}
	}
}
