/*
 * Message texts for the reader's exceptions. Two are format strings whose {0} receives log text,
 * and the Base64 message is used as it stands.
 */
namespace SelnoTix.Utility.MainLog.Reader.Resources
{
   internal static class Texts
   {
      public static string ErrorCantFindCodeEnd => "Could not find an end to @@-code in the following text: {0}";
      public static string ErrorTextDoesNotLookLikeMainLog => "Provided text does not look like main log data:\r\n{0}";
      internal static string ErrorMainLogDataMustBeBase64String => "Provided MainLog file must be a Base64 string";
   }
}
