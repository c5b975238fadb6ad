/*
 * Before or after position for non-transactable items; Before is 0, the default.
 */
namespace Garvibex.SchemaEngine.Enumerations
{
    public enum NonTransactableItemPosition
    {
        Before,
        After
    }
}
