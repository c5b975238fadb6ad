// Stand-in for Actipro's structure matching (ActiproSoftware.Text.Analysis.Implementation: StructureMatcher):
// names the token ids of the brackets that an editor matches with each other.
namespace ActiproSoftware.Text.Analysis
{
    public interface IStructureMatcher
    {
    }
}

namespace ActiproSoftware.Text.Analysis.Implementation
{
    public class StructureMatcher : ActiproSoftware.Text.Analysis.IStructureMatcher
    {
        public StructureMatcher()
        {
            CanMatchCurlyBraces = true;
            CanMatchParentheses = true;
            CanMatchSquareBraces = true;
            OpenCurlyBraceTokenId = CloseCurlyBraceTokenId = -1;
            OpenParenthesisTokenId = CloseParenthesisTokenId = -1;
            OpenSquareBraceTokenId = CloseSquareBraceTokenId = -1;
        }

        public bool CanMatchCurlyBraces { get; set; }
        public bool CanMatchParentheses { get; set; }
        public bool CanMatchSquareBraces { get; set; }
        public int OpenCurlyBraceTokenId { get; set; }
        public int CloseCurlyBraceTokenId { get; set; }
        public int OpenParenthesisTokenId { get; set; }
        public int CloseParenthesisTokenId { get; set; }
        public int OpenSquareBraceTokenId { get; set; }
        public int CloseSquareBraceTokenId { get; set; }
        public bool CanMatchAngleBraces { get; set; }
    }
}
