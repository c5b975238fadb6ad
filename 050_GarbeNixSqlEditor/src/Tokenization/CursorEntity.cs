/*
 * Represents a named cursor, declared at a given line and text range, as an entity declaration
 * that reports no columns, shows the title "Cursor Reference" and uses the reserved-word image.
 */
using ActiproSoftware.Text;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Tokenization.Entities;

 namespace GarbeNix.SqlEditor.Tokenization
{
    internal class CursorEntity : EntityDeclaration
    {
        public CursorEntity(string name, int lineNumber, TextRange range)
            : base(name, lineNumber, range)
        {

        }

        public override bool HasColumns
        {
            get { return false; }
        }

        public override string TypeTitle
        {
            get { return "Cursor Reference"; }
        }

        protected override int ImageIndex
        {
            get { return SqlImageHelper.GetImageIndex(TokenWordType.ReservedWord); }
        }
    }
}
