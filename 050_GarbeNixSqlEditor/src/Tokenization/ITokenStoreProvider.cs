using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.Tokenization {
	/// <summary>
	/// Defines an object that provides token stores.
	/// </summary>
	public interface ITokenStoreProvider {
		/// <summary>
		/// Returns the token store that covers the given document offset.
		/// </summary>
		RecursiveTokenStore GetTokenStore(int offset);
		/// <summary>
		/// Returns the pre-parsed tokens from the start of the batch that holds the offset up to
		/// that offset, for reading the context before the cursor.
		/// </summary>
		PreParsedTokenStore CursorToBatchStartTokens(int offset);
	}
}
