/*
 * Describes how a guide step is shown: four settable images, one per validation look, plus a label
 * and hover text.
 */
using System.Windows.Media;

namespace SelnoTix.FlightPlanningViewBaseClasses.Interface
{
    public interface IGuideGraphicalContent
    {
        ImageSource UnfilledImage { get; set; }

        ImageSource WarningImage { get; set; }

        ImageSource ErrorImage { get; set; }

        ImageSource GuideValidatedImage { get; set; }


        string Label { get; set; }

        string HoverText { get; set; }
    }
}
