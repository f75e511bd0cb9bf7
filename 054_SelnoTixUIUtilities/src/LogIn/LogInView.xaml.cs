/*
 * Constructs the view and loads its XAML-defined content through InitializeComponent; nothing else
 * runs here.
 */
using System.Windows;
using System.Windows.Controls;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;

namespace SelnoTix.UIUtilities.LogIn
{
	/// <summary>
	/// Interaction logic for LogInView.xaml
	/// </summary>
	public partial class LogInView
	{
		public LogInView()
		{
			InitializeComponent();
		}
	}
}
