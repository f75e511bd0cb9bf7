/*
 * Holds the code-behind of a user control plus a label that shortens its text to fit its width.
 * When content is set from outside, the label measures that text once in Verdana at its font size.
 * It reports the measured size as its desired size, capped by the available width. On each size
 * change it replaces the shown content with the leading words and the last word joined by an
 * ellipsis.
 */
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    public partial class TelrerexDispatchWindow : UserControl
    {
        public TelrerexDispatchWindow()
        {
            InitializeComponent();
        }
    }

    public class ATCTextBlock : Label
    {
        private const string m_Elipsis = " ... ";
        /// <summary>
        /// Set while the size handler writes shortened text, so OnContentChanged keeps the full
        /// original text rather than overwriting it.
        /// </summary>
        private bool m_SettingValue = false;
        private string m_OriginalText;
        private double m_RequiredWidth;
        private double m_RequiredHeight;

        public ATCTextBlock()
        {
            this.SizeChanged += ATCTextBlock_SizeChanged;
        }

        private void ATCTextBlock_SizeChanged(object sender, System.Windows.SizeChangedEventArgs e)
        {
            m_SettingValue = true;
            if (this.Content != null)
            {
                this.Content = GetATCText(e.NewSize);
            }
            m_SettingValue = false;
        }

        private string GetATCText(System.Windows.Size size)
        {
            var splits = m_OriginalText.Split(new[] { ' ' });
            // Assumes about 6.5 pixels per character, so a width of 130 allows 20 characters.
            int numChars = (int)(size.Width / 6.5);
            // Text is shortened only when the width is more than 60 below the measured width. For
            // example, text measured 300 wide is shortened at a width of 230.
            if (size.Width < m_RequiredWidth - 60)
            {
                int elipsisLength = splits[splits.Length - 1].Length + m_Elipsis.Length;
                string result = "";
                // Adds whole words while the result plus the next word, its space, the ellipsis
                // and the last word stays under numChars.
                for (var i = 0; i < splits.Length - 1 && result.Length + elipsisLength + splits[i].Length + 1 < numChars; result += splits[i] + ' ', i++) ;
                result += m_Elipsis + splits[splits.Length - 1];
                return result;
            }
            return m_OriginalText;
        }

        protected override System.Windows.Size MeasureOverride(System.Windows.Size constraint)
        {
            // A narrower constraint sets the width, and the height always stays the measured text
            // height.
            if (constraint.Width < m_RequiredWidth)
                return new System.Windows.Size(constraint.Width, m_RequiredHeight);
            return new System.Windows.Size(m_RequiredWidth, m_RequiredHeight);
        }

        protected override void OnContentChanged(object oldContent, object newContent)
        {
            base.OnContentChanged(oldContent, newContent);
            if (m_SettingValue) return;
            m_OriginalText = (string)newContent;
            if (m_OriginalText == null)
            {
                m_RequiredWidth = 0;
                m_RequiredHeight = 0;
                return;
            }
            var formattedText = new System.Windows.Media.FormattedText(
            m_OriginalText,
            System.Globalization.CultureInfo.GetCultureInfo("en-us"),
            System.Windows.FlowDirection.LeftToRight,
            new System.Windows.Media.Typeface("Verdana"),
            this.FontSize,
            System.Windows.Media.Brushes.Black);
            m_RequiredWidth = formattedText.Width;
            m_RequiredHeight = formattedText.Height;
        }
    }
}
