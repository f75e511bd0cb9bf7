/*
 * Supplies background brushes for info, warning and error banners. The constructor reads the
 * infoBannerColor, warningBannerColor and errorBannerColor app settings once and parses each into
 * a color. A setting that is missing or cannot be parsed leaves that color Silver and logs a
 * warning. Instance creates a shared handler on first use, though the public constructor also
 * allows separate ones.
 */
using System;
using System.Configuration;
using System.Windows.Media;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.UIUtilities.ColorHandling
{
    public class ColorHandler
    {
        #region Constants

        private string DEFAULT_INFO_BACKGROUND_COLOR = "#c6f6c1";
        #endregion

        #region Private variables

        /// <summary>
        /// Created on first access to Instance.
        /// </summary>
        private static ColorHandler s_Instance;
        /// <summary>
        /// Silver until InitializeColors replaces it with a parsed setting.
        /// </summary>
        private Color INFO_BACKGROUND_COLOR = Colors.Silver;

        private string DEFAULT_WARNING_BACKGROUND_COLOR = "#f4f6c1";
        private Color WARNING_BACKGROUND_COLOR = Colors.Silver;

        private string DEFAULT_ERROR_BACKGROUND_COLOR = "#f6c8c1";
        private Color ERROR_BACKGROUND_COLOR = Colors.Silver;
        #endregion
        #region Constructor
        public ColorHandler()
        {
            InitializeColors();
        }
        #endregion
        #region Static methods

        public static ColorHandler Instance
        {
            get { return s_Instance ?? (s_Instance = new ColorHandler());  }
        }
        #endregion
        #region Public methods

        public Brush DefaultSeverityColorBrush
        {
            get
            {
                return new SolidColorBrush(Colors.Silver);
            }
        }

        /// <summary>
        /// Returns a new brush on each call; any level other than Info or Warning gets the error
        /// color.
        /// </summary>
        public Brush GetSeverityColorBrush(SeverityLevel severityLevel)
        {
            try
            {
                switch (severityLevel)
                {
                    case SeverityLevel.Info:
                        return new SolidColorBrush(INFO_BACKGROUND_COLOR);
                    case SeverityLevel.Warning:
                        return new SolidColorBrush(WARNING_BACKGROUND_COLOR);
                    case SeverityLevel.Error:
                        return new SolidColorBrush(ERROR_BACKGROUND_COLOR);
                    default:
                        return new SolidColorBrush(ERROR_BACKGROUND_COLOR);
                }
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(ColorHandler)).Warning(String.Format("Unable to get severity color for severity level: '{0}'{1}{2}", severityLevel, Environment.NewLine, e));
                // The fallback is silver, the same color an unparsed setting keeps.
                return DefaultSeverityColorBrush;
            }
        }

        #endregion

        #region private methods
        /// <summary>
        /// Each setting is parsed on its own, so one bad value does not affect the others; the log
        /// shows the raw value, or "(empty)" when it is null or empty.
        /// </summary>
        private void InitializeColors()
        {
            string infoColor = ConfigurationManager.AppSettings["infoBannerColor"];
            string warningColor = ConfigurationManager.AppSettings["warningBannerColor"];
            string errorColor = ConfigurationManager.AppSettings["errorBannerColor"];

            if (!InitializeColor(ref INFO_BACKGROUND_COLOR, infoColor))
                ASLogManager.Instance.GetLogger(typeof(ColorHandler)).Warning(String.Format("Unable to parse banner INFO color '{0}'", string.IsNullOrEmpty(infoColor) ? "(empty)" : infoColor));
            if (!InitializeColor(ref WARNING_BACKGROUND_COLOR, warningColor))
                ASLogManager.Instance.GetLogger(typeof(ColorHandler)).Warning(String.Format("Unable to parse banner WARNING color '{0}'", string.IsNullOrEmpty(warningColor) ? "(empty)" : warningColor));
            if (!InitializeColor(ref ERROR_BACKGROUND_COLOR, errorColor))
                ASLogManager.Instance.GetLogger(typeof(ColorHandler)).Warning(String.Format("Unable to parse banner ERROR color '{0}'", string.IsNullOrEmpty(errorColor) ? "(empty)" : errorColor));
        }

        /// <summary>
        /// Writes colorValue only when parsing succeeds; empty input or a string the converter
        /// rejects by throwing returns false and keeps the previous color. A hex value such as
        /// #RRGGBB or a named color such as Red parses.
        /// </summary>
        private bool InitializeColor(ref Color colorValue, string newColorValue)
        {
            try
            {
                if (String.IsNullOrEmpty(newColorValue))
                    return false;
                colorValue = (Color)ColorConverter.ConvertFromString(newColorValue);
                return true; 
            }
            catch
            {
                
            }
            return false;
        }

        #endregion
    }
}
