/*
 * Renders an HTML string as the inlines of a TextBlock. Each change of Html clears the existing
 * inlines, parses the new markup into an HtmlTagTree and lets HtmlUpdater add inlines from that
 * tree. The callback runs only on a change, so the default value "Html" is never rendered.
 */
using QuickZip.MiniHtml2;
using System.IO;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.UIUtilities {
    public class HtmlTextBlock : TextBlock {
        public static DependencyProperty HtmlProperty =
    DependencyProperty.Register( "Html", typeof( string ), typeof( HtmlTextBlock ),
    new UIPropertyMetadata( "Html", OnHtmlChanged ) );

        public string Html {
            get { return (string)GetValue( HtmlProperty ); }
            set { SetValue( HtmlProperty, value ); }
        }

        public static void OnHtmlChanged( DependencyObject s,
    DependencyPropertyChangedEventArgs e ) {
            var control = (HtmlTextBlock)s;
            control.Inlines.Clear();
            QuickZip.MiniHtml2.HtmlTagTree rootTag = new QuickZip.MiniHtml2.HtmlTagTree();
            HtmlParser parser = new HtmlParser( rootTag );
            // A null value is parsed as empty markup.
            parser.Parse( new StringReader( e.NewValue as string ?? string.Empty ) );
            HtmlUpdater updater = new HtmlUpdater( control );
            updater.Update( rootTag );
        }
    }
}
