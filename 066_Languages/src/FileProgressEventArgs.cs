/*
 * Reports progress through a set of files: which file index out of how many, and that file's name.
 */
using System;

public class FileProgressEventArgs: EventArgs
{
    public FileProgressEventArgs(int indexOfFile, int countOfFiles, string fileName)
    {
        IndexOfFile = indexOfFile;
        CountOfFiles = countOfFiles;
        FileName = fileName;
    }

    public int CountOfFiles { get; }


    public int IndexOfFile { get; }

    public string FileName { get; }
}
