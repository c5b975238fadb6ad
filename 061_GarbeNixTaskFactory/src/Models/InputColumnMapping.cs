/*
 * Pairs two input columns. Both name properties read straight through to their column, so they
 * throw NullReferenceException if that column is null.
 */
namespace GarbeNix.TaskFactory.Models
{
    public class InputColumnMapping
    {
        public InputColumn FirstColumn { get; set; }

        public InputColumn SecondColumn { get; set; }

        public string FirstColumnName
        {
            get
            {
                return FirstColumn.Name;
            }
        }

        public string SecondColumnName
        {
            get
            {
                return SecondColumn.Name;
            }
        }

        public InputColumnMapping(InputColumn firstColumn, InputColumn secondColumn)
        {
            FirstColumn = firstColumn;
            SecondColumn = secondColumn;
        }
    }
}
