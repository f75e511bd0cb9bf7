// Stand-in for Telerik UI for WPF's grid aggregates (CountFunction, SumFunction, RadGridView.AggregateFunctions and
// CalculateAggregates) and the grid options the mass-and-balance page (121) sets: each function counts the grid's
// items or sums its field over them.
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Markup;
using Telerik.Windows.Data;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Data")]

namespace Telerik.Windows.Data
{
    public abstract class AggregateFunction
    {
        public string Caption { get; set; }

        /// <summary>The item property that the function reads.</summary>
        public string SourceField { get; set; }

        public string ResultFormatString { get; set; }

        public DataTemplate ResultTemplate { get; set; }

        public HorizontalAlignment HorizontalContentAlignment { get; set; }

        /// <summary>The last result, formatted with ResultFormatString.</summary>
        public string Result { get; private set; }

        internal void Calculate(System.Collections.IEnumerable items)
        {
            object value = Aggregate(items.Cast<object>().Where(item => item != null && item != System.Windows.Data.CollectionView.NewItemPlaceholder).ToList());
            Result = string.Format(ResultFormatString ?? "{0}", value);
        }

        protected abstract object Aggregate(System.Collections.Generic.IList<object> items);

        protected double FieldValue(object item)
        {
            var property = SourceField == null ? null : item.GetType().GetProperty(SourceField);
            return property == null ? 0 : Convert.ToDouble(property.GetValue(item));
        }
    }

    public class CountFunction : AggregateFunction
    {
        protected override object Aggregate(System.Collections.Generic.IList<object> items) => items.Count;
    }

    public class SumFunction : AggregateFunction
    {
        protected override object Aggregate(System.Collections.Generic.IList<object> items) => items.Sum(item => FieldValue(item));
    }
}

namespace Telerik.Windows.Controls
{
    public partial class RadGridView
    {
        public bool ShowGroupPanel { get; set; }

        public bool CanUserFreezeColumns { get; set; }

        public Collection<AggregateFunction> AggregateFunctions { get; } = new Collection<AggregateFunction>();

        /// <summary>Works every aggregate function out anew over the grid's items.</summary>
        public void CalculateAggregates()
        {
            foreach (var function in AggregateFunctions)
                function.Calculate(Items);
        }
    }
}
