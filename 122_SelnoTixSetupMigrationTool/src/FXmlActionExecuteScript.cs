/*
 * Runs other migration files, found by a folder path with a wildcard file name, as nested
 * migrations. For each matched file, ExecuteOption decides whether it runs. A run loads the file
 * with a fresh FMigrationLoader, executes its actions through the shared MigrationHandler one log
 * level deeper, and then marks the file as executed. Errors are handled one file at a time.
 */
using System;
using System.IO;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
	/// <summary>
	/// Provides methods for executing sub-migration files.
	/// </summary>
	public class FXmlActionExecuteScript : FXmlAction
	{
		public enum ExecuteOption{
			IfNewFile,
			IfNotExecuted,
			Always
		}

		private string m_filename;
		private bool m_searchSubdirectories;
		private ExecuteOption m_executeOption; 

		public FXmlActionExecuteScript(FMigrationHandler parent, FMigrationLoader loader, System.Xml.XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction) 
			: base(parent, loader, actionParms, defaultValues, isDefaultAction)
		{
			m_filename = GetParameterString("Filename", true);
			m_searchSubdirectories = GetParameterBool("SearchSubdirectories", false, false);
			// Defaults to Always, so every matched file runs unless the parameter says otherwise.
			m_executeOption = (ExecuteOption)GetParameterEnum("ExecuteOption", typeof(ExecuteOption), false, ExecuteOption.Always);
		}

		protected override void ExecuteAction()
		{
     		SearchOption searchOption = SearchOption.TopDirectoryOnly;
			if (m_searchSubdirectories)
			{
				searchOption = SearchOption.AllDirectories;
			}

			// Listing happens outside the per-file try, so a missing folder throws straight out of
			// the action.
			string[] files = Directory.GetFiles(Path.GetDirectoryName(m_filename), Path.GetFileName(m_filename), searchOption);
			for (int i = 0; i < files.Length; i++)
			{
				try
				{
					bool executeScript = false;
					switch (m_executeOption)
					{
						case ExecuteOption.IfNewFile:
							executeScript = MigrationHandler.Log.IsNewFile(files[i]);
							break;
						case ExecuteOption.IfNotExecuted:
							executeScript = !MigrationHandler.IsMigrationFileExecuted(files[i]);
							break;
						case ExecuteOption.Always:
							executeScript = true;
							break;
					}

					if (executeScript)
					{
						FMigrationLoader migrationLoader = new FMigrationLoader(MigrationHandler);
						migrationLoader.LoadMigrationFile(files[i], TerminateOnError);
						MigrationHandler.Log.AddCompleted(string.Format("Sub-migrationfile loaded: '{0}'", files[i]));

						try
						{
							// The finally block undoes this, so the log level is restored even
							// when the sub-migration throws.
							MigrationHandler.Log.AddSublevel(1);
							MigrationHandler.ExecuteActions(migrationLoader.Actions);
							if (migrationLoader.Actions.HasDoneUpdates)
							{
								this.SetHasDoneUpdates();
							}
							// Reached only when all sub-actions returned, so a file whose actions
							// threw is not marked as executed.
							this.MigrationHandler.SetMigrationFileExecuted(files[i]);
						}
						finally
						{
							MigrationHandler.Log.AddSublevel(-1);
						}
					}
				}
				catch (Exception error)
				{
					string message = String.Format("Error while executing sub-migrationfile: {0}", error.Message);
					// With TerminateOnError the message is rethrown and the remaining files are
					// skipped. Otherwise it is logged and the loop goes on with the next file.
					if (TerminateOnError)
						throw new Exception(message);
					else
						MigrationHandler.Log.AddError(message);
				}
			}
		}

        /// <summary>
        /// Returns a string identifying the FXmlAction instance.
        /// </summary>
        public override string Type
        {
            get { return this.GetType().ToString(); }
        }
	}
}
