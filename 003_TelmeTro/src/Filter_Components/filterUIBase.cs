using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan.Connectors;

namespace TelmeTro.Filter_Components
{
    /// <summary>
    /// Raised by filter controls when their text changes, with the new text.
    /// </summary>
    public delegate void TextChangedHandler(object sender, EventArgs e, string text);

    /// <summary>
    /// Base of the filter controls: one SharePoint field, whose predicates the control writes into
    /// a query and reads back from one. Subclasses supply hasFilter, addPredicates, loadPredicates
    /// and clearFilterUI.
    /// </summary>
    public class filterUIBase : UserControl, IUIFilter
    {
        protected SPUtils.SPColumnName _sharePointField = SPUtils.SPColumnName.Unknown;
        /// <summary>
        /// A fixed value some controls compare the field with.
        /// </summary>
        protected string _fieldValue = "";
        protected Query.Conjunctions _initialConjunction = Query.Conjunctions.And;

        public filterUIBase()
        {
        }

        public SPUtils.SPColumnName SharePointField
        {
            get { return _sharePointField; }
            set
            {
                _sharePointField = value;
                initializeField(value);
            }
        }

        public Query.Conjunctions InitialConjunction
        {
            get { return _initialConjunction; }
            set { _initialConjunction = value; }
        }

        public bool HasFilter
        {
            get { return hasFilter(); }
        }

        /// <summary>
        /// A disabled control (such as a hidden assigned-to filter) adds nothing to the query.
        /// </summary>
        public bool IsEnabled
        {
            get { return Enabled; }
        }

        public virtual void InitializeUI()
        {
        }

        public bool InitializeField(SPUtils.SPColumnName sharePointField)
        {
            _sharePointField = sharePointField;
            return initializeField(sharePointField);
        }

        /// <summary>
        /// Writes this control's predicates into the query; false when that failed.
        /// </summary>
        public bool Save(Query query)
        {
            bool saved = true;
            try
            {
                addPredicates(query);
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Unable to save the filter for field " + _sharePointField.ToString());
                saved = false;
            }
            return saved;
        }

        public void AddPredicates(Query query)
        {
            addPredicates(query);
        }

        /// <summary>
        /// Clears the control and shows the query's predicates on this control's field, and its
        /// keywords.
        /// </summary>
        public bool LoadQuery(Query query)
        {
            clearFilterUI();
            if (query == null)
                return true;
            bool loaded = true;
            List<Predicate> predicates = getApplicablePredicates(query);
            if (predicates.Count > 0)
                loaded = loadPredicates(predicates);
            if (!Utils.IsBlank(query.Keywords))
                loaded = loadKeywords(query) && loaded;
            return loaded;
        }

        public bool LoadPredicates(List<Predicate> predicates)
        {
            return loadPredicates(predicates);
        }

        public bool LoadPredicate(Predicate predicate)
        {
            return loadPredicates(new List<Predicate>(new Predicate[] { predicate }));
        }

        public void ClearFilterUI()
        {
            clearFilterUI();
        }

        protected virtual bool hasFilter()
        {
            return false;
        }

        protected virtual void addPredicates(Query spQuery)
        {
        }

        protected virtual bool loadPredicates(List<Predicate> predicates)
        {
            return true;
        }

        /// <summary>
        /// Controls that show the query's free keywords read them here.
        /// </summary>
        protected virtual bool loadKeywords(Query spQuery)
        {
            return true;
        }

        protected virtual void clearFilterUI()
        {
        }

        protected virtual bool initializeField(SPUtils.SPColumnName sharePointField)
        {
            return true;
        }

        /// <summary>
        /// The query's predicates on this control's field; a control bound to no field (one that
        /// lets the user pick the column) takes them all.
        /// </summary>
        protected virtual List<Predicate> getApplicablePredicates(Query spQuery)
        {
            List<Predicate> predicates = new List<Predicate>();
            string fieldName = _sharePointField.ToString();
            foreach (Predicate predicate in spQuery.Predicates)
            {
                if (_sharePointField == SPUtils.SPColumnName.Unknown ||
                    predicate.Name == fieldName)
                    predicates.Add(predicate);
            }
            return predicates;
        }

        protected virtual void dispose()
        {
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                dispose();
            base.Dispose(disposing);
        }
    }
}
