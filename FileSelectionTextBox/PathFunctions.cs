using System.Collections.Generic;
using System.IO;

namespace InputOutput
{

    /// <summary>
    /// Path helpers for the file and folder text boxes.
    /// </summary>
    public class PathFunctions
    {

        /// <summary>
        /// Returns path relative to basePath, so that Path.GetFullPath(Path.Combine(basePath, result))
        /// gives path again, as the CheckPath methods resolve it. A path on another drive comes back
        /// whole, and an empty path stays empty.
        /// </summary>
        public string RelativePath(string basePath, string path)
        {
            if (string.IsNullOrEmpty(path)) return path;
            char separator = Path.DirectorySeparatorChar;
            string[] baseParts = Path.GetFullPath(basePath).TrimEnd(separator).Split(separator);
            string[] pathParts = Path.GetFullPath(path).TrimEnd(separator).Split(separator);
            int common = 0;
            while (common < baseParts.Length && common < pathParts.Length && baseParts[common] == pathParts[common])
            {
                common += 1;
            }
            if (common == 0) return path;

            List<string> parts = new List<string>();
            for (int i = common; i < baseParts.Length; i++) parts.Add("..");
            for (int i = common; i < pathParts.Length; i++) parts.Add(pathParts[i]);
            return string.Join(separator.ToString(), parts.ToArray());
        }
    }
}
