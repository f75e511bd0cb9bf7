/*
 * Holds one step of a guide list: its name, description, four state images and visibility. It
 * notifies bindings when Visible or DisplayImage change. Setting ValidationState swaps
 * DisplayImage to the matching image, so a view only needs to bind to DisplayImage.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Media;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;

namespace SelnoTix.FlightPlanning.ViewModel
{
	public class GuideItem : INotifyPropertyChanged
	{
		#region private fields

		private ValidationState _validationState;
		private ImageSource _displayImage;
		private Boolean	_visible;

		#endregion

		/// <summary>
		/// Starts in the default look and visible. Required stays false and Prerequisites stays
		/// null unless they are set afterwards.
		/// </summary>
		public GuideItem(String name, 
							String description, 
							ImageSource defaultImage, 
							ImageSource notCompleted, 
							ImageSource errorImage, 
							ImageSource completedImage)
		{
			Name = name;
			Description = description;
			DefaultImage = defaultImage;
			DisplayImage = defaultImage;
			NotCompletedImage = notCompleted;
			ErrorImage = errorImage;
			CompletedImage = completedImage;
			
			Visible = true;
		}

		#region public properties
        //no backing fields for this
		public String Name { get; set; }
		public String Description { get; set; }
		public Boolean Required { get; set; }
		public List<Int32> Prerequisites { get; set; }
		public ImageSource ErrorImage { get; set; }
		public ImageSource NotCompletedImage { get; set; }
		public ImageSource DefaultImage { get; set; }
		public ImageSource CompletedImage { get; set; }

		public Boolean Visible
		{
			get { return _visible; }
			set
			{
				_visible = value;
				RaisePropertyChanged("Visible");
			}

		}
		public ImageSource DisplayImage
		{
			get { return _displayImage; }
			set
			{
				_displayImage = value;
				RaisePropertyChanged("DisplayImage");
			}
		}

        /// <summary>
        /// Raises no change notification of its own, so bindings see the state only through
        /// DisplayImage. An unknown value keeps the current image. The image properties are plain
        /// auto properties, so replacing one takes effect only at the next assignment here.
        /// </summary>
        public ValidationState ValidationState
		{
			get { return _validationState; }
			set
			{
				_validationState = value;
				switch (value)
				{
					case ValidationState.Default:
						DisplayImage = DefaultImage;
						break;
					case ValidationState.NotCompleted:
						DisplayImage = NotCompletedImage;
						break;
					case ValidationState.Completed:
						DisplayImage = CompletedImage;
						break;
					case ValidationState.Error:
						DisplayImage = ErrorImage;
						break;
					default:
						break;
				}
			}
		}
		#endregion

		#region helper methods
		public event PropertyChangedEventHandler PropertyChanged;

		private void RaisePropertyChanged(String value)
		{
			// Copying to a local keeps the null check and the call on the same delegate, even if
			// the last handler unsubscribes in between.
			var handler = PropertyChanged;
			if (handler != null)
				handler(this, new PropertyChangedEventArgs(value));
		}

		#endregion

	}
}
