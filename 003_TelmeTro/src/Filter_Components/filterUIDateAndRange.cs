namespace TelmeTro.Filter_Components
{
    /// <summary>
    /// The date filter with a specific date or a date range, under the name the stage designers
    /// use; filterUIDateAndRangeSimple holds it (its handlers still carry this name).
    /// </summary>
    public class filterUIDateAndRange : filterUIDateAndRangeSimple
    {
    }
}
