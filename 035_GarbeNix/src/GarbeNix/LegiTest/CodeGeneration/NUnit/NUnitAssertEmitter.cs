using System;
using System.CodeDom;
using GarbeNix.LegiTest.Contracts.Core;
using NUnit.Framework;

namespace GarbeNix.LegiTest.CodeGeneration.NUnit
{
    /// <summary>
    /// Emits assertions as calls on NUnit's Assert; the base emitter's method names (AreEqual, Greater, Less,
    /// Inconclusive, Throws...) are NUnit's.
    /// </summary>
    public class NUnitAssertEmitter : AssertEmitter
    {
        protected override Type AssertType
        {
            get { return typeof(Assert); }
        }

        public override Type FrameworkExceptionType
        {
            get { return typeof(AssertionException); }
        }

        protected override CodeExpression IsOfTypeExpression(Type expectedType, CodeReferenceExpression actualExpression, CodeExpression message)
        {
            if (actualExpression == null) throw new ArgumentNullException("actualExpression");
            // Emits Assert.IsInstanceOf(typeof(expectedType), actual, message).
            return new CodeMethodInvokeExpression(
                new CodeTypeReferenceExpression(AssertType),
                "IsInstanceOf",
                new CodeTypeOfExpression(expectedType), actualExpression.Expression, message);
        }
    }
}
