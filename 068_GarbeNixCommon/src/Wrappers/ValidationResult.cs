namespace GarbeNix.Common.Wrappers
{
	using System;
	using System.Collections.Generic;
	using System.Linq;

	/// <summary>
	/// Represents a validation result and contains information about the result.
	/// </summary>
	public class ValidationResult : IValidationResult
	{
		/// <summary>
		/// Flag indicating whether this instance is valid.
		/// </summary>
		private bool isValid;

		/// <summary>
		/// The validation error messages (if any).
		/// </summary>
		private IEnumerable<string> validationErrorMessages;

		/// <summary>
		/// Returns a validation result indicating a valid value.
		/// </summary>
		/// <value>
		/// The valid.
		/// </value>
		public static ValidationResult Valid
		{
			// A new instance is returned on each read, with an empty message list.
			get { return new ValidationResult(true); }
		}

		/// <summary>
		/// Gets a value indicating whether whether this result is valid.
		/// </summary>
		/// <value>
		/// <c>true</c> if this instance is valid; otherwise, <c>false</c>.
		/// </value>
		public bool IsValid
		{
			get { return this.isValid; }
		}

		private void SetIsValid(bool c)
		{
			this.isValid = c;
		}

		/// <summary>
		/// Gets the validation error messages if the validation failed (otherwise an empty enumeration).
		/// </summary>
		/// <value>
		/// The validation error messages.
		/// </value>
		public IEnumerable<string> ValidationErrorMessages
		{
			get { return this.validationErrorMessages; }
		}

		private void SetValidationErrorMessages(IEnumerable<string> c)
		{
			this.validationErrorMessages = c;
		}

		/// <summary>
		/// Returns a validation result indicating an invalid value.
		/// </summary>
		/// <param name="validationErrorMessages">The validation error messages.</param>
		/// <returns>A validation result indicating an invalid value.</returns>
		/// <exception cref="System.ArgumentNullException"><paramref name="validationErrorMessages" /> was null</exception>
		public static ValidationResult Invalid(IEnumerable<string> validationErrorMessages)
		{
			if (validationErrorMessages == null)
			{
				throw new ArgumentNullException("validationErrorMessages");
			}

			return new ValidationResult(false, validationErrorMessages);
		}

		/// <summary>
		/// Returns a validation result indicating an invalid value.
		/// </summary>
		/// <param name="validationErrorMessage">The validation error message.</param>
		/// <returns>A validation result indicating an invalid value.</returns>
		/// <exception cref="System.ArgumentNullException"><paramref name="validationErrorMessage" /> was null</exception>
		public static ValidationResult Invalid(string validationErrorMessage)
		{
			// An empty message is rejected like null, so an invalid result always carries at least
			// one non-empty message.
			if (String.IsNullOrEmpty(validationErrorMessage))
			{
				throw new ArgumentNullException("validationErrorMessage");
			}

			return Invalid(new[] { validationErrorMessage });
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ValidationResult" /> class.
		/// </summary>
		/// <param name="isValid">if set to <c>true</c> [is valid].</param>
		private ValidationResult(bool isValid)
			: this(isValid, Enumerable.Empty<string>())
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ValidationResult" /> class.
		/// </summary>
		/// <param name="isValid">if set to <c>true</c> [is valid].</param>
		/// <param name="validationErrorMessages">The validation error messages.</param>
		private ValidationResult(bool isValid, IEnumerable<string> validationErrorMessages)
		{
			// The messages are copied into a list, so later changes to the caller's sequence do
			// not show through, and a lazy sequence is evaluated once here.
			this.SetValidationErrorMessages(new List<string>(validationErrorMessages));
			this.SetIsValid(isValid);
		}
	}
}
