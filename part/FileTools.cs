using System;
using System.Collections.Generic;
using System.IO;

public static class FileTools
{
    /// <summary>
    /// В целом работает корректно, необходимо проверять на предмет оставления указания что именно является папкой, а что файлом. 
    /// Все пути обязательно должны заканчиваться на косую черту.
    /// </summary>
    /// <param name="szPath">Исходный путь</param>
    /// <param name="szDrive">Диск</param>
    /// <param name="szDir">Папка</param>
    /// <param name="szFName">Имя файла</param>
    /// <param name="szExt">Расширение</param>
    public static void PathSplit(string szPath, ref string szDrive, ref string szDir, ref string szFName, ref string szExt)
    {
        var szDrive2 = "";
        var szDir2 = "";
        var szFName2 = "";
        var szExt2 = "";
        int iPos = 0;


        //IF ISNULL szPath THEN RETURN
        if (!(string.IsNullOrEmpty(szPath)))
        {
            // A one-character path has neither a drive nor a server and is taken as a name.
            if ((szPath.Length > 1) && (szPath.Substring(1, 1) == ":"))
            {
                //IF PATH STARTS WITH [DRIVE]:
                szDrive2 = szPath.Substring(0, 2);
                // "C:\dir\f.txt" splits into the drive "C:" and the rest "\dir\f.txt".
                szPath = szPath.Substring(2);
                //REMOVE FROM FILENAME

            }
            else if (szPath.StartsWith(@"\\"))
            {
                //IF PATH STARTS WITH [SERVER,]\\[SERVER]
                szPath = szPath.Substring(2);

                //FIND NEXT SLASH:
                iPos = szPath.IndexOf(@"\");
                if (iPos == -1)
                    iPos = szPath.IndexOf("/");
                if (iPos == -1)
                {
                    //NO SLASH, THEN ENTIRE PATH IS SERVER AND SHARE
                    szDrive2 = @"\\" + szPath;
                    szPath = "";
                }
                else
                {
                    szDrive2 = @"\\" + szPath.Substring(0, iPos);
                    szPath = szPath.Substring(iPos);
                }

            }



            //FIRST, FIND ANY PATH INFO:
            int n1 = szPath.LastIndexOf("/");
            int n2 = szPath.LastIndexOf(@"\");
            // Whichever separator comes last wins, "/" or "\". When neither is present iPos is -1.
            if (n1 >= n2)
                iPos = n1;
            else
                iPos = n2;


            // IPOS ACTUALLY POINTS TO SLASH,
            // SO INCLUDING THAT SLASH NECESSITATES +1 IN SUBSTRING CALL
            szDir2 = szPath.Substring(0, iPos + 1);
            // For "\dir\f.txt" the directory keeps its trailing slash, "\dir\", and the name is
            // "f.txt". When iPos is -1 the directory is "" and the whole path becomes the name.
            szFName2 = szPath.Substring(iPos + 1);

            // IF ENTIRE PATH IS THE FILE NAME, THEN FIX:
            if (szDir2.Length == 0)
                szFName2 = szPath;

            iPos = szFName2.LastIndexOf(".");
            // Only the last dot splits the name, so "a.tar.gz" gives "a.tar" and "gz", and the
            // extension carries no dot. A name starting with a dot, such as ".cfg", gets no
            // extension.
            if (iPos > 0)
            {
                szExt2 = szFName2.Substring(iPos + 1);
                szFName2 = szFName2.Substring(0, iPos);
            }


            //SET RETURN SIGNATURES
            szDrive = szDrive2;
            // The ref outputs are written only here, after every part has been computed.
            szDir = szDir2;
            szFName = szFName2;
            szExt = szExt2;
        }
        else
        {
            //SET ALL RETURNS TO ""
            szDrive = "";
            szDir = "";
            szFName = "";
            szExt = "";
        }

    }


    /// <summary>
    /// Перегрузка PathSplit, но возвращет структуру данных
    /// </summary>
    /// <param name="szPath">Исходный путь</param>
    /// <returns>Структура с частями пути</returns>
    public static FileToolsSplitPath PathSplit(string szPath)
    {

        string Drive = "";
        string Path = "";
        string Filename = "";
        string Extension = "";
        FileToolsSplitPath FResult = new FileToolsSplitPath();
        PathSplit(szPath, ref Drive, ref Path, ref Filename, ref Extension);
        FResult.Drive = Drive;
        FResult.Path = Path;
        FResult.Filename = Filename;
        FResult.Extension = Extension;
        return FResult;
    }


    /// <summary>
    /// Функция объединяющая в путь папки, юни, строку, наименование файла и его расширение.
    /// </summary>
    /// <param name="szDrive">Диск</param>
    /// <param name="szDir">Папка</param>
    /// <param name="szFName">Имя файла</param>
    /// <param name="szExt">Расширение</param>
    /// <returns>Собранный путь</returns>

    public static string PathMake(string szDrive, string szDir, string szFName, string szExt)
    {
        char[] trimms = { '\\' };
        string szPath = null;
        // Drive and directory are joined here when both are non-empty; a directory without a drive
        // is kept below, and a drive without a directory is dropped. The non-short-circuit &
        // dereferences both strings, so a null in either throws.
        if ((szDrive.Length > 0) & (szDir.Length > 0))
        {
            if (!(szDrive.StartsWith(@"\\")))
                szDrive = szDrive.Substring(0, 1) + ":";
            szDrive = szDrive.TrimEnd(trimms);
            // Backslashes are trimmed from both ends so that the joins below add exactly one each:
            // ("C:", "\dir\", "f", "txt") gives "C:\dir\f.txt". Forward slashes are not trimmed.
            szDir = szDir.Trim(trimms);

            //WHAT ABOUT THE FILENAME?
            //INSIST ON IT FOR NOW
            if (szFName.Length > 0)
            {
                szFName = szFName.Trim(trimms);
                //WHAT ABOUT THE EXTENSION?
                if (szExt.Length > 0)
                {
                    // The extension is accepted with or without its leading dot.
                    if (!(szExt.StartsWith(".")))
                        szExt = "." + szExt;
                    szPath = szDrive + @"\" + szDir + @"\" + szFName + szExt;
                }
                else
                {
                    //NO EXTENSION
                    szPath = szDrive + @"\" + szDir + @"\" + szFName;
                }

            }
            else
            {
                //APPEARS TO BE FOLDER, NO EXTENSION
                szPath = szDrive + @"\" + szDir;
            }
        }
        else if (szDir.Length > 0)
        {
            //NO DRIVE: THE DIRECTORY, RELATIVE OR ROOTED, IS KEPT AS PATHSPLIT GIVES IT, WITH ITS SLASH
            if ((szExt.Length > 0) && !(szExt.StartsWith(".")))
                szExt = "." + szExt;
            szPath = szDir + szFName.Trim(trimms) + szExt;
        }
        else if (szFName.Length > 0)
        {

            //NO DIRS - JUST DISK, FILENAME, AND EXTENSION

            szFName = szFName.Trim(trimms);
            if (szExt.Length > 0)
            {
                if (!(szExt.StartsWith(".")))
                    szExt = "." + szExt;
                szPath = szFName + szExt;
            }
            else
            {
                //NO EXTENSION, EITHER
                szPath = szFName;
            }
        }
        else
        {
            //VERY PROBLEMATIC - TOO MUCH MISSING 
            //RETURN NULL WHICH CAN PROBABLY BE CHECKED EXTERNALLY
            szPath = null;
        }

        return szPath;
    }


    /// <summary>
    /// Перегрузки функции объединяющей папки юни и строку
    /// </summary>
    /// <param name="szDrive">Диск</param>
    /// <param name="szDir">Папка</param>
    /// <param name="szFName">Имя файла</param>
    /// <returns>Собранный путь</returns>

    public static string PathMake(string szDrive, string szDir, string szFName)
    {

        return PathMake(szDrive, szDir, szFName, "");

    }

    /// <summary>
    /// Перегрузки функции объединяющей папки и юни
    /// </summary>
    /// <param name="szDrive">Диск</param>
    /// <param name="szDir">Папка</param>
    /// <returns>Собранный путь</returns>

    public static string PathMake(string szDrive, string szDir)
    {

        return PathMake(szDrive, szDir, "", "");

    }

    /// <summary>
    /// Перегрузка функции объединяющей юни
    /// </summary>
    /// <param name="szDrive">Диск</param>
    /// <returns>Собранный путь</returns>
    public static string PathMake(string szDrive)
    {

        // The root directory makes the drive's own path: "C:" gives "C:\".
        return PathMake(szDrive, @"\", "", "");

    }


    /// <summary>
    /// Структура возвращения найструктуры
    /// </summary>
    public struct FileToolsSplitPath
    {
        /// <summary>
        /// Юни
        /// </summary>
        public string Drive;
        /// <summary>
        /// Папка
        /// </summary>
        public string Path;
        /// <summary>
        /// Файл
        /// </summary>
        public string Filename;
        /// <summary>
        /// Расширение
        /// </summary>
        public string Extension;
    }


    /// <summary>
    /// Функция чтения и занесения содержимого текстового файла в массив
    /// </summary>
    /// <param name="Filepath">Путь к файлу</param>
    /// <param name="FileLineArray">Указатель на массив, куда заносятся строки</param>
    public static void FileReadToArray(string Filepath, ref List<string> FileLineArray)
    {
        // The caller's list is cleared before the file is opened, so it is already empty if
        // opening throws.
        FileLineArray.Clear();
        // открыть файл для чтения
        using (StreamReader reader = new StreamReader(Filepath))
        {
            // StreamReader picks the encoding from a byte order mark and otherwise reads UTF-8.
            string line = null;
            // читать построчно
            do
            {
                line = reader.ReadLine();
                if (!(line == null))
                    FileLineArray.Add(line);
            } while (!(line == null));
            reader.Close();
        }
    }


    /// <summary>
    /// Функция записи содержимого массива в файл построчно.
    /// </summary>
    /// <param name="Filepath">Путь к файлу</param>
    /// <param name="FileLineArray">содержимое записываемое в файл</param>
    public static void FileWriteFromArray(string Filepath, ref List<string> FileLineArray)
    {
        // открыть файл для записи
        using (StreamWriter writer = new StreamWriter(Filepath))
        {
            // писать построчно
            foreach (string Line in FileLineArray)
                writer.WriteLine(Line);
            writer.Close();
        }
    }


    /// <summary>
    /// Функция получения пути к временному файлу
    /// </summary>
    /// <param name="Ext">Расширение файла</param>
    /// <param name="RemovePath">при <b>False</b> - полный путь к временному файлу, при <b>True</b> - только имя файла</param>
    /// <returns>Путь к временному файлу</returns>
    public static string GetTempFilePath(string Ext, bool RemovePath)
    {
        // GetTempFileName creates an empty uniquely named .tmp file, which is used here only for
        // its name.
        string FResult = System.IO.Path.GetTempFileName();
        FileToolsSplitPath TempFilePath = FileTools.PathSplit(FResult);
        // The placeholder file is deleted, so the returned path with Ext does not exist yet and
        // nothing holds that name. For example "tmpA1.tmp" with "txt" gives "tmpA1.txt", plus the
        // temp folder unless RemovePath is true.
        File.Delete(FResult);
        if (RemovePath == true)
            FResult = FileTools.PathMake("", "", TempFilePath.Filename, Ext);
        else
            FResult = FileTools.PathMake(TempFilePath.Drive, TempFilePath.Path, TempFilePath.Filename, Ext);
        return FResult;
    }


    /// <summary>
    /// Функция сравнения 2-х файлов
    /// </summary>
    /// <param name="sFirstFile">Путь к первому файлу</param>
    /// <param name="sSecondFile">ПУть ко второму файлу</param>
    /// <returns>В случае одинакового содержимого True</returns>
    public static bool File_Compare(string sFirstFile, string sSecondFile)
    {
        bool FResult = true;
        int iFile = 0;
        //validate input parameters
        if ((string.IsNullOrEmpty(sFirstFile)) || (string.IsNullOrEmpty(sSecondFile)))
            return false;
        //check existance of both file if false return function
        if ((File.Exists(sFirstFile)) && (File.Exists(sSecondFile)))
        {
            //Read all files into a single byte array
            byte[] FirstFile = File.ReadAllBytes(sFirstFile);
            byte[] SecondFile = File.ReadAllBytes(sSecondFile);
            //Check the byte count of the two files
            if (FirstFile.Length == SecondFile.Length)
            {
                //if same number of bytes then compare each byte in array
                for (iFile = FirstFile.GetLowerBound(0); iFile <= FirstFile.GetUpperBound(0); iFile++)
                {
                    if (FirstFile[iFile] != SecondFile[iFile]) //files don't match
                        return false;
                }
            }
            else
            {
                //files don't match
                return false;
            }

        }
        else
        {
            FResult = false;
        }
        return FResult;

    }
}
