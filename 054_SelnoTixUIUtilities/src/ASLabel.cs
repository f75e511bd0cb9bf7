/*
 * Label that swaps its text for a shorter alternative when it is given less width than the full
 * text needs, and restores the full text once it fits again. OnContentChanged keeps the full
 * string in originalContentValue and copies it to the tooltip when ShowLongTextInToolTip is set.
 * minRealSize holds the width the full text needs. OnRenderSizeChanged measures that width on the
 * first resize and compares it with each new size, while MeasureOverride brings the long text back
 * early when the constraint widens. The isSettingText flag marks content writes made by the label
 * itself, so they are not taken for new content.
 */
namespace SelnoTix.UIUtilities
{
    using System;
    using System.Windows;
    using System.Windows.Controls;

    public class ASLabel : Label
    {
        public bool ShowLongTextInToolTip
        {
            get
            {
                return (bool)this.GetValue(ShowLongTextInToolTipProperty);
            }
            set
            {
                this.SetValue(ShowLongTextInToolTipProperty, value);
            }
        }

        public string ShortText
        {
            get
            {
                return (string)this.GetValue(ShortTextProperty);
            }
            set
            {
                this.SetValue(ShortTextProperty, value);
            }
        }

        public string HtmlToolTip
        {
            get
            {
                return (string)this.GetValue(HtmlToolTipProperty);
            }
            set
            {
                this.SetValue(HtmlToolTipProperty, value);
            }
        }

        public static readonly DependencyProperty HtmlToolTipProperty =
            DependencyProperty.Register("HtmlToolTip", typeof(string), typeof(ASLabel), new FrameworkPropertyMetadata(null, HTMLToolTipChanged));

        public static readonly DependencyProperty ShowLongTextInToolTipProperty =
            DependencyProperty.Register("ShowLongTextInToolTip", typeof(bool), typeof(ASLabel), new UIPropertyMetadata(true));

        protected override Size MeasureOverride(Size constraint)
        {
            // Restores the long text before the base class measures, so the label asks for the
            // full width whenever the constraint allows it.
            if (this.isShowingShortText && this.canFitLongText(constraint))
            {
                this.setLongText();
            }

            return base.MeasureOverride(constraint);
        }


        /// <summary>
        /// Set after the first full-width measurement. Until then minRealSize is empty, so every
        /// width counts as fitting.
        /// </summary>
        private bool isRealSizeUpdated = false;

        /// <summary>
        /// True while the label writes Content itself, so OnContentChanged does not store the short
        /// text as the original.
        /// </summary>
        private bool isSettingText = false;

        private bool isShowingShortText = false;

        /// <summary>
        /// Set when content changes away from a non-empty string. It tells the next resize to
        /// measure the full width again.
        /// </summary>
        private bool longTextChanged = false;

        private Size minRealSize;

        private string originalContentValue;

        public static readonly DependencyProperty ShortTextProperty =
            DependencyProperty.Register("ShortText", typeof(string), typeof(ASLabel), new UIPropertyMetadata(null));

        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);

            // Without a short text or any content there is nothing to swap.
            if (this.ShortText == null)
            {
                return;
            }

            if (this.Content == null)
            {
                return;
            }

            if (!this.isRealSizeUpdated)
            {
                Size actualSize = sizeInfo.NewSize;
                // Measuring with unlimited space gives the width the full text wants. Measuring
                // again with the actual size brings DesiredSize back to the real slot. This first
                // pass assumes the long text is the current content.
                this.Measure(new Size(Double.PositiveInfinity, Double.PositiveInfinity));
                this.minRealSize = this.DesiredSize;
                this.Measure(actualSize);

                this.isRealSizeUpdated = true;
            }
            else
            {
                if (this.longTextChanged)
                {
                    // A throwaway label measures the stored full text, because this label may be
                    // showing the short text at that moment.
                    Label temp = new Label();

                    temp.Content = this.originalContentValue;
                    temp.Measure(new Size(Double.PositiveInfinity, Double.PositiveInfinity));

                    this.minRealSize = temp.DesiredSize;
                    this.longTextChanged = false;
                }
            }

            // Example: if the full text needs a width of 120 and the label gets 90, the short text
            // is shown; at a width of 130 the full text comes back.
            if (!this.canFitLongText(sizeInfo.NewSize))
            {
                if (this.ShortText != null)
                {
                    this.setShortText();
                }
            }
            else if (this.isShowingShortText)
            {
                this.setLongText();
            }
        }

        private void setLongText()
        {
            this.isShowingShortText = false;
            this.isSettingText = true;
            this.Content = this.originalContentValue;
            this.isSettingText = false;
        }

        /// <summary>
        /// Only width is compared; height plays no part.
        /// </summary>
        private bool canFitLongText(Size sizeInfo)
        {
            return sizeInfo.Width >= this.minRealSize.Width;
        }

        private void setShortText()
        {
            this.isSettingText = true;
            this.Content = this.ShortText;
            this.isSettingText = false;
            this.isShowingShortText = true;
        }

        protected override void OnContentChanged(object oldContent, object newContent)
        {
            if (!this.isSettingText)
            {
                // Only a change away from a non-empty string requests a new measurement. The first
                // content is measured by the first resize instead.
                if (!String.IsNullOrEmpty(oldContent as string))
                {
                    this.longTextChanged = true;
                }

                // Content that is not a string is stored as null.
                this.originalContentValue = newContent as string;
                if (this.ShowLongTextInToolTip)
                {
                    this.ToolTip = this.originalContentValue;
                }
            }

            // While the label is shortened, new content is at once replaced by the short text
            // again. The new full text only appears once it fits.
            if (this.isShowingShortText)
            {
                this.setShortText();
            }
        }

        /// <summary>
        /// Builds an HtmlTextBlock tooltip from the HtmlToolTip string, or clears the tooltip when
        /// that string is null. Either way, it replaces any tooltip that was set from the long
        /// text.
        /// </summary>
        public static void HTMLToolTipChanged(DependencyObject d, DependencyPropertyChangedEventArgs args)
        {
            if (d == null)
            {
                return;
            }
            if (!(d is ASLabel))
            {
                return;
            }
            
            var thisInstance = (ASLabel)d;
            if (thisInstance.HtmlToolTip != null)
            {
                var tooltipTextBlock = new HtmlTextBlock();
                tooltipTextBlock.Html = thisInstance.HtmlToolTip;
                thisInstance.ToolTip = tooltipTextBlock;
            }
            else 
            {
                thisInstance.ToolTip = null;
            }
        }
    }
}
