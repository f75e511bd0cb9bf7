using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace MvvmFoundation
{
    /// <summary>
    /// In-house MvvmFoundation framework: bindable object whose properties are named by expressions.
    /// </summary>
    public abstract class NotifyPropertyChanged : AbstractObservableObject
    {
        protected void RaisePropertyChanged<T>(Expression<Func<T>> property)
        {
            RaisePropertyChanged(((MemberExpression)property.Body).Member.Name);
        }

        /// <summary>
        /// Stores the value and raises PropertyChanged when it differs from the field; true when it changed.
        /// </summary>
        protected bool Set<T>(Expression<Func<T>> property, ref T field, T value)
        {
            if (EqualityComparer<T>.Default.Equals(field, value))
            {
                return false;
            }

            field = value;
            RaisePropertyChanged(property);
            return true;
        }
    }
}
