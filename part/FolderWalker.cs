using System;
using System.Collections.Generic;
using System.IO;


/// <summary>
/// Walks every folder in Folders depth first. All events are raised synchronously on the thread
/// that calls Start.
/// </summary>
public class FolderWalker
{

    // Public Variables
    public List<string> Folders = new List<string>();
    private bool bProcessFilesFirst = true;
    private bool bRecurseFolders = true;
    private bool bCancelOperation = false;
    // Public Events
    public delegate void StartingEventHandler();
    public event StartingEventHandler Starting;
    public delegate void FinishedEventHandler(List<DirectoryInfo> ProcessedFolders, List<FileInfo> ProcessedFiles);
    public event FinishedEventHandler Finished;

    // Internal counters for progress....
    private List<DirectoryInfo> lProcessedFolders = new List<DirectoryInfo>();
    private List<FileInfo> lProcessedFiles = new List<FileInfo>();

    public delegate void NewFolderEventHandler(DirectoryInfo FolderPath);
    public event NewFolderEventHandler NewFolder;
    public delegate void NewFolderFilesEventHandler(List<FileInfo> FolderFiles);
    public event NewFolderFilesEventHandler NewFolderFiles;
    public delegate void NewFileEventHandler(FileInfo FileInfo);
    public event NewFileEventHandler NewFile;

    public FolderWalker()
    {

        // Constructor

    }

    public FolderWalker(string InitialFolder)
    {

        // Constructor

        Folders.Add(InitialFolder);

    }

    public FolderWalker(string InitialFolder, bool RecurseFolders)
    {

        // Constructor

        Folders.Add(InitialFolder);
        bRecurseFolders = RecurseFolders;

    }


    public bool ProcessFilesFirst
    {

        // Property

        get
        {
            return bProcessFilesFirst;
        }

        set
        {
            bProcessFilesFirst = value;
        }
    }


    public bool RecurseFolders
    {

        // Property

        get
        {
            return bRecurseFolders;
        }

        set
        {
            bRecurseFolders = value;
        }
    }

    /// <summary>
    /// The flag is checked only when a folder is entered, so the current folder's files still
    /// finish. Nothing resets the flag, so after Cancel, later Start calls on this instance raise
    /// only Starting and Finished.
    /// </summary>
    public void Cancel()
    {

        // Method to cancel processing of folder scans

        // You could use threads instead
        // to do this asynchronously
        // but since most people just want to know 
        // when it finishes, this takes care of it

        bCancelOperation = true;

    }


    public void Start()
    {

        // Begin Processing

        if (Starting != null)
        {
            Starting();
        }

        // Reset counter
        lProcessedFolders.Clear();
        lProcessedFiles.Clear();

        // Begin processing
        foreach (string Folder in Folders)
        {
            RecurseFolder(Folder);
        }

        // All Finished, so raise event
        if (Finished != null)
        {
            Finished(lProcessedFolders, lProcessedFiles);
        }

    }


    private void RecurseFolder(string targetFolder)
    {

        // A folder skipped after cancellation is not recorded, and Finished still fires.
        if (bCancelOperation == true)
        {
            // Exit out if we were cancelled
            return;
        }

        // Raise Event
        if (NewFolder != null)
        {
            NewFolder(new DirectoryInfo(targetFolder));
        }

        // Bump folder counter
        lProcessedFolders.Add(new DirectoryInfo(targetFolder));

        // Process Files in current folder
        if (bProcessFilesFirst == true)
        {
            // Process files first
            ProcessFiles(targetFolder);
        }

        // Should we process subfolders?
        if (bRecurseFolders == true)
        {
            // Recurse through subfolders calling RecurseFolder again
            string[] folders = System.IO.Directory.GetDirectories(targetFolder);
            // GetDirectories and GetFiles throw on a folder that cannot be read, and the exception
            // ends the whole walk, so Finished is not raised.
            foreach (string folder in folders)
            {
                RecurseFolder(folder);
            }
        }

        // See comment above
        if (bProcessFilesFirst == false)
        {
            // Now process any files in the current folder
            // Only will execute if we didnt do it earlier
            ProcessFiles(targetFolder);
        }


    }


    private void ProcessFiles(string targetDirectory)
    {

        // Get the file locations

        string[] fileEntries = System.IO.Directory.GetFiles(targetDirectory);

        // Copy them into a List(of FileInfo) object

        List<FileInfo> FileList = new List<FileInfo>();
        for (int i = 0; i <= fileEntries.Length - 1; i++)
        {
            FileList.Add(new FileInfo(fileEntries[i]));
        }

        // Raise Event
        if (NewFolderFiles != null)
        {
            // NewFolderFiles gets the whole folder's list before any NewFile event for that
            // folder.
            NewFolderFiles(FileList);
        }

        // Loop through files in this directory
        foreach (String fileName in fileEntries)
        {

            // Raise Event
            if (NewFile != null)
            {
                NewFile(new FileInfo(fileName));
            }

            // The FileInfo recorded here is a separate object from the one passed to NewFile.
            lProcessedFiles.Add(new FileInfo(fileName));

        }
    }
}
