using System;
using System.Collections.Generic;
using System.Windows.Media.Imaging;

namespace SelnoTix.FlightPlanningViewBaseClasses.Utility
{

    /// <summary>
    /// This class verify if the image someone is asking is inside the PelveTec library and loads it into a cache
    /// </summary>
    public class BitmapLoader
    {
        /// <summary>
        /// Base pack URI of the Images folder in the PelveTec_v_0_2 assembly; the
        /// Default category appends the file name directly to it.
        /// </summary>
        private const String ImagePath = "pack://application:,,,/PelveTec_v_0_2;Component/Images/";


        // SINGLETON PATTERN
        private static BitmapLoader instance;

        /// <summary>
        /// Singleton pattern: get the unique instance of the BibtmapLoader
        /// </summary>
        public static BitmapLoader Instance
        {
            // The instance is created on first access and reused for every later call.
            get
            {
                if (instance == null)
                {
                    instance = new BitmapLoader();
                }

                return instance;
            }
        }

        private Dictionary<String, BitmapImage> bitmapCache = new Dictionary<string, BitmapImage>();

        /// <summary>
        /// this methode load the image to the bitmapCache
        /// </summary>
        /// <param name="imagepath">Image path, it should be a valid image path</param>
        /// <returns>An instance of BitmapImage loaded by WPF</returns>
        private BitmapImage LoadFromCache(Uri imagepath)
        {
            // Every request for the same path gets back the same BitmapImage object, including one
            // frozen earlier by LoadImageSource.
            if (bitmapCache.ContainsKey(imagepath.AbsolutePath))
            {
                return bitmapCache[imagepath.AbsolutePath];
            }
              
            // If the constructor throws, nothing is added, so a failed path is tried again on the
            // next request.
            BitmapImage bitmapImage = new BitmapImage(imagepath);
            // Add cannot hit a duplicate key here because the ContainsKey check above returned
            // early for a known path.
            bitmapCache.Add(imagepath.AbsolutePath, bitmapImage);
            return bitmapImage;
        }

        /// <summary>
        /// Load an Image based on the name and the category
        /// </summary>
        /// <param name="name">The name of the file to load</param>
        /// <param name="category">The category, it is used to include the right image folder</param>
        /// <returns>A BitmapImage equivalent the file to load in needed folder at run-time</returns>
        public BitmapImage Load(string name, ImageCategory category = ImageCategory.Default)
        {
            BitmapImage bitmapImage = null;

            // A null or empty name returns null without building a URI or touching the cache.
            if (string.IsNullOrEmpty(name))
            {
                return null;
            }

            // DEFAULT
            if (category == ImageCategory.Default)
            {
                // Each category block maps to one folder; for example, Load("a.png",
                // ImageCategory.Map) resolves to Images/Map/a.png.
                try
                {
                    bitmapImage = LoadFromCache(new Uri(ImagePath + name, UriKind.Absolute));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  // Any failure, such as a malformed URI or a missing resource, ends as null. The
                  // categories are exclusive, so no later block matches and the final return gives
                  // null.
                  bitmapImage = null;
                }
            }

            // MAIN MENU IMAGES
            if (category == ImageCategory.MainMenuImage)
            {
                try
                {
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/MainMenuImages/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  bitmapImage = null;
                }
            }

            // RIBBON IMAGE
            if (category == ImageCategory.RibbonImage)
            {
                try
                {
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/RibbonImages/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  bitmapImage = null;
                }
            }

            // GUIDE ERROR IMAGE
            if (category == ImageCategory.GuideErrorImage)
            {
                try
                {
                    // The four guide categories share GuideImages and differ only in the status
                    // subfolder.
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/GuideImages/StatusError/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  bitmapImage = null;
                }
            }

            // GUIDE UNFILLED IMAGE
            if (category == ImageCategory.GuideUnfilledImage)
            {
                try
                {
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/GuideImages/StatusUnfilled/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  bitmapImage = null;
                }
            }

            // GUIDE VALIDATED IMAGE
            if (category == ImageCategory.GuideValidatedImage)
            {
                try
                {
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/GuideImages/StatusValidated/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  bitmapImage = null;
                }
            }

            // GUIDE WARNING IMAGE
            if (category == ImageCategory.GuideWarningImage)
            {
                try
                {
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/GuideImages/StatusWarning/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  bitmapImage = null;
                }
            }

            // AIRPORT SELECTOR IMAGE
            if (category == ImageCategory.AirportSelectorImage)
            {
                try
                {
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/AirportSelectorIcons/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  bitmapImage = null;
                }
            }

            // FLOW AND ALL ICONS IMAGE
            if (category == ImageCategory.FlowIcons)
            {
                try
                {
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/FlowIcons/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  bitmapImage = null;
                }
            }

            //VALIDATION
            if (category == ImageCategory.Validation)
            {
                try
                {
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/Validation/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  bitmapImage = null;
                }
            }

            //Map
            if (category == ImageCategory.Map)
            {
                try
                {
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/Map/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                    bitmapImage = null;
                }
            }

            // ERROR WARNING INFO
            if (category == ImageCategory.InfoErrorWarning)
            {
                try
                {
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/InfoErrorWarning/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  bitmapImage = null;
                }
            }

            // FILGHT LIST AND ALL ICONS IMAGE
            if (category == ImageCategory.FlightList)
            {
                try
                {
                    bitmapImage = LoadFromCache(new Uri("pack://application:,,,/PelveTec_v_0_2;Component/Images/FlightList/" + name));
                    return bitmapImage;
                }
                catch (Exception)
                {
                  bitmapImage = null;
                }
            }


            // Return default value => null;
            return bitmapImage;
        }

        /// <summary>
        /// Load an Image based on the name and the category
        /// </summary>
        /// <param name="name">The name of the file to load</param>
        /// <param name="category">The category, it is used to include the right image folder</param>
        /// <returns>An ImageSource equivalent to the file to load in needed folder at run-time</returns>
        public System.Windows.Media.ImageSource LoadImageSource(string name, ImageCategory category)
        {
            // A category with no block above also returns null.
            System.Windows.Media.ImageSource imageSource = null;

            BitmapImage bitmapImage = Load(name, category);
            if (bitmapImage != null)
            {
                imageSource = bitmapImage;
            }

            if (imageSource != null)
            {
                // Freezing affects the cached instance, so later Load calls return the frozen,
                // unmodifiable bitmap. A frozen bitmap can be used from threads other than the one
                // that created it.
                imageSource.Freeze();
            }
            return imageSource;
        }
    }
}
