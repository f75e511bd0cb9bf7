/*
 * Base for map items, holding a description and opacity and exposing PropertyChanged for binding.
 */
using System.ComponentModel;

namespace SelnoTix.FlightPlanning.ViewModel.Map
{
    public class ASMapitem :INotifyPropertyChanged
    {
        public string Description { get; set; }
        public double Opacity { get; set; }
        public event PropertyChangedEventHandler PropertyChanged;
    }
}
