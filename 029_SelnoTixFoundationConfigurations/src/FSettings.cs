/*
 * Declares a settings source that returns all settings as one FSettingsItem and writes an item's
 * value from a string.
 */
using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;
using SelnoTix.Utility.ASIoUtility;
using Microsoft.Win32;
using System;

 
namespace SelnoTix.Foundation.ConfigurationsFoundation
{
   public abstract class FSettings
   {
      public abstract FSettingsItem GetAllSettings();
      public abstract void UpdateValue(FSettingsItem item, String value);
   }
}
