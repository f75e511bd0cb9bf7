/*
 * Picks one of four styles for an ASTextBox based on its state: the empty style when it has no
 * text, and otherwise the style that matches its ValidationStatus. Each style lives in an
 * ASDependencyPropertyHelper wrapper that the property getter creates on first read. Because each
 * setter reads the getter first, the wrapper exists before it is written. The protected get
 * methods return null when a wrapper was never created, and subclasses can override them.
 * Containers of any other type fall through to the base selector.
 */
namespace SelnoTix.UIUtilities
{
    using System;
    using System.Windows;
    using System.Windows.Controls;

    public class ASStyleSelector : StyleSelector
    {
        /// <summary>
        /// Null until the matching property is first read or written.
        /// </summary>
        private ASDependencyPropertyHelper<Style> m_EmptyStateStyle;

        private ASDependencyPropertyHelper<Style> m_ValidStateStyle;

        private ASDependencyPropertyHelper<Style> m_InvalidStateStyle;

        private ASDependencyPropertyHelper<Style> m_IndeterminateStateStyle;

        public ASStyleSelector()
        {
        }

        public Style EmptyStateStyle
        {
            get
            {
                if (this.m_EmptyStateStyle == null)
                {
                    this.m_EmptyStateStyle = new ASDependencyPropertyHelper<Style>();
                }

                return this.m_EmptyStateStyle.Value;
            }

            set
            {
                // Reading EmptyStateStyle here creates the wrapper, so the write below never meets
                // a null field. A style equal to the current one is not written again.
                if (this.EmptyStateStyle != value)
                {
                    this.m_EmptyStateStyle.Value = value;
                }
            }
        }

        public Style ValidStateStyle
        {
            get
            {
                if (this.m_ValidStateStyle == null)
                {
                    this.m_ValidStateStyle = new ASDependencyPropertyHelper<Style>();
                }

                return this.m_ValidStateStyle.Value;
            }

            set
            {
                // Uses the same lazy creation and equality check as EmptyStateStyle.
                if (this.ValidStateStyle != value)
                {
                    this.m_ValidStateStyle.Value = value;
                }
            }
        }

        public Style InvalidStateStyle
        {
            get
            {
                if (this.m_InvalidStateStyle == null)
                {
                    this.m_InvalidStateStyle = new ASDependencyPropertyHelper<Style>();
                }

                return this.m_InvalidStateStyle.Value;
            }

            set
            {
                // Uses the same lazy creation and equality check as EmptyStateStyle.
                if (this.InvalidStateStyle != value)
                {
                    this.m_InvalidStateStyle.Value = value;
                }
            }
        }

        public Style IndeterminateStateStyle
        {
            get
            {
                if (this.m_IndeterminateStateStyle == null)
                {
                    this.m_IndeterminateStateStyle = new ASDependencyPropertyHelper<Style>();
                }

                return this.m_IndeterminateStateStyle.Value;
            }

            set
            {
                // Uses the same lazy creation and equality check as EmptyStateStyle.
                if (this.IndeterminateStateStyle != value)
                {
                    this.m_IndeterminateStateStyle.Value = value;
                }
            }
        }

        public override Style SelectStyle(object item, DependencyObject container)
        {
            // The type must match exactly, so a subclass of ASTextBox is handed to the base
            // selector.
            if (container.GetType() == typeof(ASTextBox))
            {
                var dataContainer = container as ASTextBox;

                // Empty text takes precedence over validation status. For example, an Invalid box
                // with no text gets the empty style.
                if (String.IsNullOrEmpty(dataContainer.Text))
                {
                    return this.getEmptyStateStyle();
                }
                else
                {
                    // Each defined ValidationStatus value returns here. An undefined value cast to
                    // the enum falls through to the base selector.
                    switch (dataContainer.ValidationStatus)
                    {
                        case ValidationStatus.Valid:
                            return this.getValidStateStyle();
                        case ValidationStatus.Invalid:
                            return this.getInvalidStateStyle();
                        case ValidationStatus.Indeterminate:
                            return this.getIndeterminateStateStyle();
                    }
                }
            }

            return base.SelectStyle(item, container);
        }

        protected virtual Style getEmptyStateStyle()
        {
            // Returns null when no style of this kind was ever set or read, so SelectStyle then
            // gives the box no style.
            if (this.m_EmptyStateStyle == null)
            {
                return null;
            }

            return this.m_EmptyStateStyle.Value;
        }

        protected virtual Style getValidStateStyle()
        {
            if (this.m_ValidStateStyle == null)
            {
                return null;
            }

            return this.m_ValidStateStyle.Value;
        }

        protected virtual Style getInvalidStateStyle()
        {
            if (this.m_InvalidStateStyle == null)
            {
                return null;
            }

            return this.m_InvalidStateStyle.Value;
        }

        protected virtual Style getIndeterminateStateStyle()
        {
            if (this.m_IndeterminateStateStyle == null)
            {
                return null;
            }

            return this.m_IndeterminateStateStyle.Value;
        }
    }
}
