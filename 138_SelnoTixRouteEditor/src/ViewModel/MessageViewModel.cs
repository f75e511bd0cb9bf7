/*
 * Backs a message dialog: it holds the text, type and severity, and offers Ok, Yes, No and Cancel
 * commands, each of which raises Finished. Each command's event args carry an action for the
 * subscriber. Ok and Yes pass along the accept action given to the constructor. No and Cancel pass
 * an action that does nothing. The view model never runs the action itself.
 */
using System;
using SelnoTix.Utility;
using SelnoTix.Utility.ASErrorHandling;
using GalaSoft.MvvmLight.Command;

namespace SelnoTix.RouteEditor.ViewModel
{
	public class MessageViewModel
	{
		#region Public event

		/// <summary>
		/// Raised by every command; if nothing subscribes, running a command has no visible effect.
		/// </summary>
		public event EventHandler<MessageViewFinishedArgs> Finished;

		#endregion Public event

		#region Privat members

		private RelayCommand _okCommand;
		private RelayCommand _yesCommand;
		private RelayCommand _noCommand;
		private RelayCommand _cancelCommand;

		#endregion

		#region Public properties

		public string Message { get; }

		public MessageType MessageType { get; }

		public SeverityLevel SeverityLevel { get; }

		#endregion

		#region Private properties

		/// <summary>
		/// Passed unchanged into the Finished args by Ok and Yes; the constructor does not check it
		/// for null.
		/// </summary>
		private Action OnAcceptAction { get; }

		#endregion

		#region Public constructors

		public MessageViewModel(string message, MessageType messageType, SeverityLevel messageSeverityLevel, Action onAccept)
		{
			Message = message;
			MessageType = messageType;
			SeverityLevel = messageSeverityLevel;
			OnAcceptAction = onAccept;
		}

		#endregion

		#region Commands

		public RelayCommand OkCommand
		{
			get
			{
				// Created on first read and reused, so every binding gets the same command
				// instance.
				if( _okCommand == null)
				{
					_okCommand = new RelayCommand(OkAction, OkAction_CanExecute);
				}
				return _okCommand;
			}
		}

		public RelayCommand YesCommand
		{
			get
			{
				if (_yesCommand == null)
				{
					_yesCommand = new RelayCommand(YesAction, YesAction_CanExecute);
				}
				return _yesCommand;
			}
		}

		public RelayCommand NoCommand
		{
			get
			{
				if (_noCommand == null)
				{
					_noCommand = new RelayCommand(NoAction, NoAction_CanExecute);
				}
				return _noCommand;
			}
		}

		public RelayCommand CancelCommand
		{
			get
			{
				if (_cancelCommand == null)
				{
					_cancelCommand = new RelayCommand(CancelAction, CancelAction_CanExecute);
				}
				return _cancelCommand;
			}
		}

		private void OkAction()
		{
			OnFinished(new MessageViewFinishedArgs(OnAcceptAction));
		}

		/// <summary>
		/// All four CanExecute checks return true, so the commands never disable their buttons.
		/// </summary>
		private bool OkAction_CanExecute()
		{
			return true;
		}

		private void YesAction()
		{
			OnFinished(new MessageViewFinishedArgs(OnAcceptAction));
		}

		private bool YesAction_CanExecute()
		{
			return true;
		}

		private void NoAction()
		{
			// No and Cancel pass an empty action rather than null, so a subscriber can invoke it
			// without checking for these choices.
			OnFinished(new MessageViewFinishedArgs(() =>
			{
				return;
			}));
		}

		private bool NoAction_CanExecute()
		{
			return true;
		}

		private void CancelAction()
		{
			OnFinished(new MessageViewFinishedArgs(() => { return; }));
		}

		private bool CancelAction_CanExecute()
		{
			return true;
		}

		#endregion

		public void OnFinished(MessageViewFinishedArgs args)
		{
			Finished?.Invoke(this, args);
		}
	}

	/// <summary>
	/// Carries the pressed button's follow-up action from the view model to the Finished
	/// subscriber.
	/// </summary>
	public class MessageViewFinishedArgs
	{
		public Action OnFinishedAction { get; }

		public MessageViewFinishedArgs(Action onFinishedAction)
		{
			OnFinishedAction = onFinishedAction;
		}
	}
}
