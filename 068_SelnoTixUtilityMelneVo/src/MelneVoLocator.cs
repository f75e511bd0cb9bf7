/*
 * Holds one settable, program-wide IMelneVo, which stays null until something assigns it.
 */
namespace SelnoTix.Utility.MelneVo
{
    public static class MelneVoLocator
    {
        public static IMelneVo Helper { get; set; }
    }
}
