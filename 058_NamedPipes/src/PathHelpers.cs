/*
 * Creates a folder when it is missing, returning true if the folder exists afterwards and false if
 * the check or the creation threw.
 */
using System.IO;

public class PathHelpers
{
  public static bool EnsurePathExists(string FolderToVerify)
  {
    try
    {
      if (Directory.Exists(FolderToVerify))
        return true;
      Directory.CreateDirectory(FolderToVerify);
      return true;
    }
    catch
    {
      return false;
    }
  }
}
