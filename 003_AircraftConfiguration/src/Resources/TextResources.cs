/*
 * Exposes selected localized strings as static properties. Each getter reads the entry of the same
 * name from LocalizationTextResources on every access, so nothing is cached here and each read
 * reflects the current localization.
 */
using System;

namespace AircraftConfiguration.Resources
{
  public static class TextResources
  {
    public static String HeaderTitle
    {
      get { return LocalizationTextResources.HeaderTitle; }
    }

    public static String WrapperViewTitle
    {
      get { return LocalizationTextResources.WrapperViewTitle; }
    }

    public static String ModuleName
    {
      get { return LocalizationTextResources.ModuleName; }
    }

    public static String DatagridHeader_Selected
    {
      get { return LocalizationTextResources.DatagridHeader_Selected; }
    }

    public static String DatagridHeader_FileDescription
    {
      get { return LocalizationTextResources.DatagridHeader_FileDescription; }
    }
  }
}
