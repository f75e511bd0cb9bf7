using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq.Expressions;

namespace MvvmFoundation
{
    /// <summary>
    /// In-house MvvmFoundation framework: base of bindable objects. Once SetReadyForDirt has run,
    /// a changed property marks the object dirty.
    /// </summary>
    public abstract class AbstractObservableObject : INotifyPropertyChanged
    {
        protected bool _isDirty;
        private bool _readyForDirt;

        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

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
            if (_readyForDirt)
            {
                _isDirty = true;
            }
            RaisePropertyChanged(property);
            return true;
        }

        public virtual bool IsDirty()
        {
            return _isDirty;
        }

        public void MakeDirty()
        {
            _isDirty = true;
        }

        /// <summary>
        /// Starts the change tracking of a freshly filled object, which counts as unchanged.
        /// </summary>
        public void SetReadyForDirt()
        {
            _isDirty = false;
            _readyForDirt = true;
        }
    }
}
