/*
 * Contract for a UI filter: it sets up its UI, loads from and saves to a Query, reports whether it
 * holds a filter, and exposes an initial conjunction.
 */
namespace TelmeTro.Filter_Components
{
    public interface IUIFilter
    {
        void InitializeUI();
        bool Save(DraraVan.Connectors.Query query);
        bool LoadQuery(DraraVan.Connectors.Query query);
        bool HasFilter { get; }
        bool IsEnabled { get; }
        void Dispose();
        DraraVan.Connectors.Query.Conjunctions InitialConjunction { set; get; }
    }
}
