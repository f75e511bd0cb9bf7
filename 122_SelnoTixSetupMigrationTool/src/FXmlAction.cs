/*
 * Turns XML action elements into runnable migration steps. The base class reads an element's
 * Parameter children and Condition elements, and resolves parameter values through the loader's
 * variables, falling back to a default action. It also wraps each run in optional mutex and file
 * locks. Subclasses read their own parameters in their constructors and implement ExecuteAction,
 * which works by building FAction objects and passing them to executeAction, so each one is run,
 * logged as completed and, when rollback is enabled, recorded for rollback. CopyFiles and
 * CreateDirectories are shared helpers that express copying, moving, synchronizing and folder
 * creation as such steps. Whenever a step changes something, SetHasDoneUpdates sets HasDoneUpdates
 * and the optional loader variable.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Linq;
using System.IO;

namespace SelnoTix.Setup.MigrationTool
{
  /// <summary>
  /// Instances are built once from XML and run through Execute; subclasses must provide
  /// ExecuteAction and Type.
  /// </summary>
  public abstract class FXmlAction
  {
    /// <summary>
    /// Parameter values keyed by lowercased name; values may still contain loader variables, which
    /// are resolved only when read.
    /// </summary>
    private Dictionary<string, string >       m_parameters;
    private FMigrationHandler                 m_handler;
    private FMigrationLoader                  m_loader;
    /// <summary>
    /// Action whose parameters are consulted when this one lacks a key and no explicit default is
    /// given; may be null.
    /// </summary>
    private FXmlAction                        m_defaultValues;
    /// <summary>
    /// Read from TerminateOnError, which is true when absent; SetTerminateOnError can force it on
    /// later.
    /// </summary>
    private bool                              m_terminateOnError;
    private FConditions                       m_conditions;
    private bool                              m_hasDoneUpdates;
    /// <summary>
    /// Passed to every FAction.Execute call made through executeAction.
    /// </summary>
    private bool                              m_ignoreErrors;
    /// <summary>
    /// When set, missing required parameters do not throw, so a default action can be built with
    /// only some parameters.
    /// </summary>
    private bool                              m_isDefaultAction;

    /// <summary>
    /// Lock and unlock names are kept separately; an empty value means no lock or unlock step of
    /// that kind.
    /// </summary>
    private string m_mutexLock = "";
    private string m_mutexUnlock = "";
    private string m_fileLock = "";
    private string m_fileUnlock = "";

    /// <summary>
    /// Name of variable to set "Hals Done Updates" when there are updates made.
    /// </summary>
    private string m_updatedVariableName = "";
    
    /// <summary>
    /// Constructor, the only one that is used when parsing a list of actions.
    /// </summary>
    public FXmlAction( FMigrationHandler handler , FMigrationLoader loader  , XmlNode actionParms , FXmlAction defaultValues , bool isDefaultAction )
    {
      m_parameters = new Dictionary<string,string>();
      m_handler    = handler;
      m_loader     = loader;
      m_defaultValues = defaultValues;
      m_isDefaultAction = isDefaultAction;

      // The update variable is only used when the attribute starts with "@". It is registered on
      // the loader as "False" here, so conditions can read it before any update happens, and
      // SetHasDoneUpdates changes it to "True".
      if (actionParms.Attributes["UpdatedVariable"] != null && actionParms.Attributes["UpdatedVariable"].Value.StartsWith("@"))
      {
          m_updatedVariableName = actionParms.Attributes["UpdatedVariable"].Value;
          loader.Parameters.Add(m_updatedVariableName, "False");
      }

      // Every direct child element whose name contains "Condition" is handed to FConditions, which
      // Execute later tests against the loader parameters.
      XmlNodeList conditions = actionParms.SelectNodes("*[contains(name(),'Condition')]");
      m_conditions = new FConditions( conditions );
      
      // Each Parameter child needs Name and Value attributes; keys are lowercased, so two names
      // differing only in case make Dictionary.Add throw.
      foreach( XmlNode actionParm in actionParms.SelectNodes("Parameter") )
      {
        AddParameter(actionParm.Attributes["Name"].Value , actionParm.Attributes["Value"].Value );
      }

      // These reads must follow the loop above because GetParameterString looks in m_parameters;
      // lock names can also come from the default action.
      m_mutexLock = GetParameterString("MutexLock", false, null);
      m_mutexUnlock = GetParameterString("MutexUnlock", false, null);
      m_fileLock = GetParameterString("FileLock", false, null);
      m_fileUnlock = GetParameterString("FileUnlock", false, null);
      // Both flags are read with an explicit default, true and false, so neither falls back to the
      // default action.
      m_terminateOnError = GetParameterBool("TerminateOnError", false, true);
      m_ignoreErrors = GetParameterBool("IgnoreErrors", false, false);
    }

    protected abstract void ExecuteAction();

    abstract public string Type
    {
        get;
    }
    
    /// <summary>
    /// Add Parameters
    /// </summary>
   
    public void AddParameter( string key , string value )
    {
      m_parameters.Add( key.ToLower() , value );
    }

    /// <summary>
    /// Gets a bool value of a parameter. The parameter can be specified as "true" , "yes" or "1" . Any other string will cause the found value to evaluate to false.
    /// </summary>
    public bool GetParameterBool( string key , bool required=false, bool defaultValue = false )
    {
      // A non-null default string is always passed, so GetParameterString returns it before
      // consulting the default action. Matching is trimmed and case-insensitive, e.g. " Yes "
      // gives true and "on" gives false.
      string val = GetParameterString(key , required , defaultValue.ToString() ).ToLower().Trim();
      return val.Equals("true") || val.Equals("yes") || val.Equals("1");
    }

    /// <summary>
    /// Get the integer value of a known parameter. Throws an exception if required and not found.
    /// </summary>
    public int GetParameterInt( string key, bool required=false )
    {
      // No default is passed here, so a missing key falls back to the default action; null or
      // empty results give 0. For example "42" returns 42 and "4x" throws with the key and value
      // in the message.
      string value = GetParameterString(key, required);
      if (String.IsNullOrEmpty(value))
        return 0;

      try
      {
        return Convert.ToInt32( value );
      }
      catch( Exception )
      {
        throw new Exception( String.Format("Parameter '{0}' has value '{1}' which, is not a valid integer." , key , value ));
      }

    }

    
    /// <summary>
    /// Get the string value of an optional parameter. If parameter isn't defined return null ( defaultvalue can override this )
    /// </summary>
    public string GetParameterString( string key , bool required=false, string defaultValue=null )
    {
      string value;
     
      // Keys are looked up lowercased, matching AddParameter, and a found value has its loader
      // variables replaced before the required check.
      if (m_parameters.TryGetValue(key.ToLower() , out value ))
      {
        string cleanValue = m_loader.Parameters.ConvertVariablesToValues(value);

        if (required == true && m_isDefaultAction == false && cleanValue == null)
          throw new Exception(String.Format("Parameter '{0}' is required.", key));

        return cleanValue;
      }
      
      // An explicit default wins, and the default action is asked only when defaultValue is null.
      if (defaultValue != null)
        return defaultValue;

      string defaultKeyValue = null;
      if (m_defaultValues != null)
          defaultKeyValue = m_defaultValues.GetParameterString(key, required, null);

      string defaultValueNoVariables = m_loader.Parameters.ConvertVariablesToValues(defaultKeyValue);
      // The required check is skipped for default actions, so only real actions throw when neither
      // they nor their defaults supply the key.
      if (required == true && m_isDefaultAction == false && defaultValueNoVariables == null)
        throw new Exception(String.Format("Parameter '{0}' is required.", key));

      return defaultValueNoVariables;      
    }
    

    public Enum GetParameterEnum(string key, Type type, bool required, Enum defaultValue = null)
    {
        // Without a default an empty string is passed, which stops the fallback to the default
        // action and makes a missing key return null. Enum.Parse is case-sensitive here, so
        // "ifdifferent" fails and becomes the exception below.
        string value = GetParameterString(key, required, defaultValue == null? "" : defaultValue.ToString());
        
        if (String.IsNullOrEmpty(value))
            return null;

        try
        {
            return (Enum)Enum.Parse(type, value);
        }
        catch (Exception)
        {
            throw new Exception(String.Format("Parameter '{0}' has value '{1}' which is not a valid MigrateItem type.", key, value));
        }
    }


    /// <summary>
    /// Runs this action if its conditions are met.
    /// </summary>
    public void Execute()
    {

        // Conditions are evaluated each time Execute runs against the current loader parameters,
        // so variables set by earlier actions affect later ones.
        if (m_conditions.IsTrue(m_loader.Parameters))
        {
            // FinalizeAction sits in finally, so the unlock steps still run when InitializeAction
            // or ExecuteAction throws; the exception itself is not caught.
            try
            {
                this.InitializeAction();
                this.ExecuteAction();
            }
            finally
            {
                this.FinalizeAction();
            }
        }
        else
        {
            // A skipped action is still written to the completed log, named by ToString.
            m_handler.Log.AddCompleted(string.Format("Action {0} is skipped as the condition for executing is not met.", this.ToString()));
            return;
        }
    }

    /// <summary>
    /// This is called whenever actual updates (file changes) are done.
    /// </summary>
    internal void SetHasDoneUpdates()
    {
        m_hasDoneUpdates = true;
        // The name is empty unless the UpdatedVariable attribute started with "@".
        if (m_updatedVariableName != "")
        {
            m_loader.Parameters.SetValue(m_updatedVariableName, "True");
        }
    }
    
    /// <summary>
    /// Has this action registered any updates (added new files for instance ) ?
    /// </summary>
    public bool HasDoneUpdates
    {
      get { return m_hasDoneUpdates;}
    }
    #region protected members for all actions

    /// <summary>
    /// Initialize operation
    /// </summary>
    protected virtual void InitializeAction()
    {
        // Locks are taken mutex first, then file, and handed to the handler; releasing them is
        // left to FinalizeAction.
        if (!String.IsNullOrEmpty(m_mutexLock))
        {
            m_handler.Lock(new FMutexLock(m_mutexLock));
        }
        if (!String.IsNullOrEmpty(m_fileLock))
        {
            m_handler.Lock(new SelnoTix.Setup.MigrationTool.Threading.ASFileLock(m_fileLock, Threading.ASFileLock.LockType.Exclusive));
        }
    }

    protected virtual void FinalizeAction()
    {
        if (!String.IsNullOrEmpty(m_mutexUnlock))
        {
            // Release goes by the MutexUnlock and FileUnlock names, which can differ from the lock
            // names, and whether to release at all is decided by the unlock parameter.
            m_handler.Unlock(m_mutexUnlock);
        }
        if (!String.IsNullOrEmpty(m_fileUnlock))
        {
            m_handler.Unlock(m_fileUnlock);
        }
    }
    /// <summary>
    /// Log action as completed.
    /// </summary>
    internal void logCompleted( FAction actionCompleted )
    {
       // Uses the step's own log text, not the XML action's name.
       m_handler.Log.AddCompleted( actionCompleted.ToLogString() );
    }

    /// <summary>
    /// Log text as completed.
    /// </summary>
    internal void logCompleted( string text )
    {
        m_handler.Log.AddCompleted(text);
    }
    
    public override string ToString()
    {
      // base.ToString returns the full type name, so
      // "SelnoTix.Setup.MigrationTool.FXmlActionCopyFolders" becomes "FXmlActionCopyFolders"; a
      // name without a dot is returned whole, since LastIndexOf gives -1.
      string strType = base.ToString();
      int lastDot = strType.LastIndexOf('.');
      return strType.Substring(lastDot+1);
    }


    /// <summary>
    /// Log action to "Roll Back Log" that will be used in case something went wrong in install process and a restore to previous state has to take place;
    /// </summary>
    internal void logToRollBack( FAction rollbackAction )
    {

      m_handler.RollbackLog.AddAction(rollbackAction);
    
    }
    
    
    /// <summary>
    /// Path to where backup of files is found
    /// </summary>


    internal string BackupPath
    {
      get { return m_handler.RollbackLog.BackupPath; }
    }

    /// <summary>
    /// Debugging mode is activated or not
    /// </summary>


    internal bool DebugEnabled
    {
      get {   return m_handler.Arguments.DebuggingMode; }
    }

    
    /// <summary>
    /// Run FAction
    /// </summary>

    internal void executeAction( FAction action )
    {
      // Logging and rollback recording happen only after Execute returns, so a step that throws is
      // neither logged as completed nor recorded for rollback.
      action.Execute(m_handler, m_ignoreErrors );
      logCompleted(action);

      if (m_handler.RollbackLog.Enabled)
        logToRollBack(action);
    }


    /// <summary>
    /// Terminate on error 
    /// </summary>


    public bool TerminateOnError
    {
      get { return m_terminateOnError; }
    }


    /// <summary>
    /// Main migration handler
    /// </summary>


    protected FMigrationHandler MigrationHandler 
    {
      get { return m_handler; }
    }
    #endregion

    /// <summary>
    /// Set Terminate on error to TRUE
    /// </summary>
    
    internal void SetTerminateOnError()
    {
      m_terminateOnError = true;
    }


    /// <summary>
    /// CopyFiles( args::1:filename 2:target path 3:target filename 4: (overwrite existent) 0:never 1:always 2:if different )
    /// </summary>
    internal void CopyFiles(string fromFilename, string toDirectory, string toFilename, bool searchSubDirectories, bool preserveSubDirectories, OverwriteExistent overwrite, FileAction fileAction, string[] filesToExcludedInSource = null)
    {

      // fromFilename is a directory plus a file pattern, e.g. "C:\Src\*.dll"; the pattern is
      // matched in that directory, and in all directories below it when searchSubDirectories is
      // set.
      SearchOption searchOption = SearchOption.TopDirectoryOnly;

      if (searchSubDirectories)
      {
        searchOption = SearchOption.AllDirectories;
      }

      string [] sourceFiles = Directory.GetFiles(Path.GetDirectoryName(fromFilename), Path.GetFileName(fromFilename), searchOption);
      // Exclusion compares full path strings exactly, so entries must have the same form
      // Directory.GetFiles returns.
      if (filesToExcludedInSource != null && filesToExcludedInSource.Any()) // exclude the files which are explicitly mentioned in the excluded-files list
      {
          sourceFiles = sourceFiles.Except(filesToExcludedInSource).ToArray();
      }

      for (int i = 0; i < sourceFiles.Length; i++)
      {
        string destinationPath = toDirectory;
        
        // preserve subdirectories

        if (searchSubDirectories && preserveSubDirectories)
        {
          string sourceDirectory = Path.GetDirectoryName(fromFilename);
          // The source directory's length is cut from each file's directory to get its relative
          // part. For example, source "C:\Src" and a file in "C:\Src\a\b" give "\a\b", and the
          // target becomes "D:\Dst\a\b".
          string relativePath = Path.GetDirectoryName(sourceFiles[i]).Remove(0, sourceDirectory.Length);
          destinationPath += relativePath;
        }

        // create directory 

        if (Directory.Exists(destinationPath) == false)
          this.CreateDirectories(destinationPath);

        // filename calculation 

        String destinationFile = Path.Combine(destinationPath, Path.GetFileName(sourceFiles[i]));
        
        // A non-empty toFilename gives every matched file that same name, so several matches all
        // target one destination path.
        if (toFilename != "")
        {
          destinationFile = Path.Combine(destinationPath, toFilename);
        }

        bool doOverwrite;

        if (File.Exists(destinationFile))
        {
          // Only an existing destination is checked against the overwrite mode; a missing one is
          // always copied.
          switch (overwrite)
          { 
            case OverwriteExistent.Always:
              doOverwrite = true;
              break;
          
            case OverwriteExistent.Never:
              doOverwrite = false;
              break;

            case OverwriteExistent.IfOlder:
              // IfOlder copies only when the destination was last written earlier than the source.
              doOverwrite = File.GetLastWriteTime(destinationFile) < File.GetLastWriteTime(sourceFiles[i]);
              break;

            case OverwriteExistent.IfDifferent:

              FileInfo fromInfo = new FileInfo(sourceFiles[i]); 
              FileInfo toInfo = new FileInfo(destinationFile); 
              // IfDifferent copies when the write times differ in either direction or the sizes
              // differ; contents are not compared.
              doOverwrite = File.GetLastWriteTime(destinationFile) != File.GetLastWriteTime(sourceFiles[i]) || fromInfo.Length != toInfo.Length;
              break;

            default:
              doOverwrite = false;
              break;
          }
        
          // Skipped files still produce a logged no-operation step.
          if (doOverwrite == false)
          {
            FAction action = new FActionNoOperation(String.Format("File {0} already exists and copy ignored",destinationFile));
            this.executeAction(action);
          }
          else
          {
            // The existing file is removed through a delete step that is given the backup path,
            // and the copy below then writes to the freed path.
            FAction action = new FActionDeleteFile(BackupPath, destinationFile); // Delete old file before copy.
            this.executeAction(action); 
            doOverwrite = true;
          }
        }
        else
        {
          doOverwrite = true;
        }
        
        if (doOverwrite)
        {
          // Every actual copy is added to the log's new-file list and marks the action as having
          // done updates.
          FAction action = new FActionCopyFile(sourceFiles[i], destinationFile);
          this.executeAction(action);
          this.MigrationHandler.Log.AddNewFile(destinationFile);
          this.SetHasDoneUpdates();

          // Move deletes the source only after it was copied; a source skipped because the target
          // exists stays in place.
          if ((fileAction == FileAction.Move ) )
          {
            action = new FActionDeleteFile(BackupPath, sourceFiles[i] );
            this.executeAction(action);
          }

        }
      }

      // Synchronize only deletes here. Files in toDirectory matching the same pattern, including
      // subdirectories when searching them, are removed when no file of that name exists in the
      // source's top directory.
      if (fileAction == FileAction.Synchronize )
      {
        string[] filesInToDirectory = Directory.GetFiles(toDirectory, Path.GetFileName(fromFilename), searchOption);

        for (int i = 0; i < filesInToDirectory.Length; i++)
        {
          if (File.Exists(Path.GetDirectoryName(fromFilename) + "\\" + Path.GetFileName(filesInToDirectory[i])) == false)
          {
            FAction action = new FActionDeleteFile(BackupPath, filesInToDirectory[i]);
            this.executeAction(action);
          }
        }
      }
    }


    /// <summary>
    /// Create folders in path
    /// </summary>

    protected void CreateDirectories(string destinationPath)
    {
      // The path is split on backslashes and rebuilt one level at a time, and each missing level
      // becomes its own logged create step; "C:\A\B" checks "C:", "C:\A" and "C:\A\B".
      List<string> parts = new List<string>(destinationPath.Split("\\".ToCharArray()));
      // A UNC path starts with two empty parts: "\\server\share\dir\sub" splits into "", "",
      // "server", "share", "dir", "sub". The server, share and first folder are merged into
      // "\\server\share\dir", so the loop starts below the share.
      if (parts.Count > 2 && parts[0] == "") // UNC PATH
      {
        parts[4] = Path.Combine(@"\\" + parts[2], parts[3], parts[4]);
        parts.RemoveAt(0);
        parts.RemoveAt(0);
        parts.RemoveAt(0);
        parts.RemoveAt(0);
      }

      System.Text.StringBuilder buildPath = new System.Text.StringBuilder();
      for (int i = 0; i < parts.Count; i++)
      {
        if (buildPath.Length > 0)
        {
          buildPath.Append("\\");
        }
        buildPath.Append(parts[i]);
        string newPath = buildPath.ToString();
        if (Directory.Exists(newPath) == false)
        {
          FAction action = new FActionCreateDirectory(newPath);
          this.executeAction(action);
        }
      }
    }

    protected void DeleteFilesAtDestination()
    {

    }
  }



  /// <summary>
  /// All behavior comes from FXmlActionFiles; this class only selects FileAction.Copy.
  /// </summary>
  public class FXmlActionCopyFiles : FXmlActionFiles
  {
    #region Public members


    /// <summary>
    /// constructor
    /// </summary>


    public FXmlActionCopyFiles( FMigrationHandler parent,
                                FMigrationLoader loader,
                                XmlNode actionParms,
                                FXmlAction defaultValues , bool isDefaultAction )
      : base( FileAction.Copy , parent, loader, actionParms, defaultValues, isDefaultAction )
    {
        
    }
    #endregion

  }

  /// <summary>
  /// Copies a whole folder tree, keeping subfolders, with IfDifferent as the default overwrite
  /// mode.
  /// </summary>
  public class FXmlActionCopyFolders : FXmlAction
  {
    private string             m_Source;
    private string[] sourceFilesExcluded = null;
    private string m_SourceFileExcludePattern;
    private string             m_Destination;
    private OverwriteExistent  m_Overwrite;

    public FXmlActionCopyFolders( FMigrationHandler parent,
                                  FMigrationLoader loader,
                                  XmlNode actionParms,
                                  FXmlAction defaultValues , bool isDefaultAction )
      : base(parent, loader, actionParms, defaultValues, isDefaultAction)
    {

      // Source and destination are required; they become full paths only if they exist when the
      // action is built, and are otherwise kept as written.
      m_Source        = GetParameterString( "FromFolder" , true );
      // Returns a DirectoryInfo object that has the same full path as the current folder path

      if(Directory.Exists(m_Source))
      {
          m_Source=new DirectoryInfo(m_Source).FullName;
      }
      // Optional file patterns separated by "|", each applied recursively under the source.
      m_SourceFileExcludePattern = GetParameterString("FromFolderFileExcludePattern");
      
        m_Destination = GetParameterString("ToFolder" , true );
        // Returns a DirectoryInfo object that has the same full path as the current folder path

        if (Directory.Exists(m_Destination))
      {
          m_Destination = new DirectoryInfo(m_Destination).FullName;
      }
      // Overwrite must name an OverwriteExistent member exactly; when it is absent, IfDifferent is
      // used.
      m_Overwrite = (OverwriteExistent)GetParameterEnum("Overwrite", typeof(OverwriteExistent), false
                                                        , OverwriteExistent.IfDifferent);
    }

    protected override void ExecuteAction()
    {
      // Missing destination folders are created as logged steps before any file is copied.
      if (Directory.Exists(Destination) == false)
      {
          CreateDirectories(Destination);
      }
        // The "*" pattern matches every file under the source. With an exclude value such as
        // "*.log|*.tmp", each pattern is searched recursively and every hit is collected as a full
        // path to skip.
        string fromFile = Path.Combine(Source, "*");

        // If any excludePattern is specified
        if (string.IsNullOrWhiteSpace(m_SourceFileExcludePattern) == false)
        {
            // Combine all the files in the output excluding the file patterns
            sourceFilesExcluded =
                m_SourceFileExcludePattern.Split('|')
                                        .SelectMany(
                                                    pattern =>
                                                    Directory.GetFiles(Path.GetDirectoryName(fromFile),
                                                                       pattern, SearchOption.AllDirectories))
                                        .ToArray();
        }

        // Searches subfolders and preserves their layout, keeps file names, and copies rather than
        // moves.
        CopyFiles(fromFile, Destination, "", true, true, m_Overwrite, FileAction.Copy, sourceFilesExcluded);
    }
    
    public override string Type
    {
        get
        {
            // Returns the full type name, including the namespace.
            return GetType().ToString();
        }
    }

    protected string[] FilesExcludedInSource
    {
        get
        {
            return sourceFilesExcluded;
        }
    }

    protected string SourceFileExcludePattern
    {
        get
        {
            return m_SourceFileExcludePattern;
        }
    }

    protected string Source
    {
        get
        {
            return m_Source;
        }
    }

    protected string Destination
    {
        get
        {
            return m_Destination;
        }
    }

  }
  /// <summary>
  /// Only selects RegistryAction.Copy; the work is done by FXmlActionRegistryKey.
  /// </summary>
  public class FXmlActionCopyRegistryKey : FXmlActionRegistryKey
  {
    /// <summary>
    /// Constructor
    /// </summary>

    public FXmlActionCopyRegistryKey( FMigrationHandler parent,
                                FMigrationLoader loader,
                                XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction )
      : base( RegistryAction.Copy, parent , loader, actionParms, defaultValues, isDefaultAction )
    {
     
        
    }
  }

  /// <summary>
  /// Writes one registry value taken from the Root, Key, Name and Value parameters.
  /// </summary>
  public class FXmlActionCreateRegistryValue : FXmlAction
  {
    private FActionRegistry.RegistryRoot    m_root;
    private string                          m_key;
    private string                          m_name;
    private string                          m_value;

    /// <summary>
    /// Constructor
    /// </summary>
        


    public FXmlActionCreateRegistryValue( FMigrationHandler          parent,
                                          FMigrationLoader loader,
                                          XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction )
      : base( parent , loader, actionParms, defaultValues, isDefaultAction)
    {
      // Root is optional and is mapped by FActionRegistry.RootStringToEnum; Key, Name and Value
      // are required unless this is a default action.
      m_root   = FActionRegistry.RootStringToEnum( GetParameterString("Root") );
      m_key    = GetParameterString("Key" , true );
      m_name   = GetParameterString("Name" , true );
      m_value  = GetParameterString("Value" , true );
    }
    protected override void ExecuteAction()
    {

        // Every run counts as an update, whatever the value held before.
        FAction action = new FActionCreateRegistryValue(m_root, m_key, m_name, m_value, BackupPath);
        this.executeAction(action);
        this.SetHasDoneUpdates();
    }
    public override string Type
    {
        get 
        { 
            return GetType().ToString(); 
        }
    }
  }
}
