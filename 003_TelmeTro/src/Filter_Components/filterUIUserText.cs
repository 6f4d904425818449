using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan.Connectors;

namespace TelmeTro.Filter_Components
{
    /// <summary>
    /// A typed user name or email address, compared with a person field.
    /// </summary>
    public partial class filterUIUserText : filterUIBase
    {
        private Predicate.Comparisons _comparison = Predicate.Comparisons.Equals;

        public filterUIUserText()
        {
            InitializeComponent();
            txtUser.MaxLength = Utils.MaxFilterTextFieldLength;
        }

        public Predicate.Comparisons Comparison
        {
            get { return _comparison; }
            set { _comparison = value; }
        }

        public string Value
        {
            get { return txtUser.Text.Trim(); }
            set { txtUser.Text = value; }
        }

        protected override bool hasFilter()
        {
            return !Utils.IsBlank(Value);
        }

        protected override void addPredicates(Query spQuery)
        {
            DraraVan.Columns.BaseColumn column = SPUtils.GetBaseColumn(_sharePointField);
            if (column != null && hasFilter())
                SPUtils.AddPredicate(spQuery, new Predicate(column, _comparison, Value));
        }

        protected override bool loadPredicates(List<Predicate> predicates)
        {
            _comparison = predicates[0].Comparison;
            Value = predicates[0].Value;
            return true;
        }

        protected override void clearFilterUI()
        {
            Value = "";
        }
    }
}
