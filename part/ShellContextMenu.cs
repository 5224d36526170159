using System;
using Microsoft.Win32;

public static class ShellContextMenu
{
    /// <summary>
    /// Writing under ClassesRoot usually needs administrator rights; without them CreateSubKey
    /// throws UnauthorizedAccessException.
    /// </summary>
    public static void Register(string fileType, string shellKeyName, string menuText, string menuCommand)
    {

        // Read HKCR\.xyz
        if (fileType.StartsWith(@"."))
        {
            // Read default value, which should contain a progID like "txtfile"
            // and set fileType to that
            RegistryKey extKey = Registry.ClassesRoot.OpenSubKey(fileType);
            // An extension is swapped for the progID in its default value. If the extension key
            // does not exist, OpenSubKey returns null and this line throws.
            fileType = (string)extKey.GetValue("");
            extKey.Close();

        }

        // ("txtfile", "MyCmd") gives "txtfile\shell\MyCmd". The menu entry is registered for every
        // extension mapped to that progID.
        string keyPath = string.Format(@"{0}\shell\{1}", fileType, shellKeyName);
        // Создать ключ верхнего уровня: ее значение
        // будет отображаться в меню правой кнопки мыши
        using (RegistryKey key = Registry.ClassesRoot.CreateSubKey(keyPath))
        {
            key.SetValue(null, menuText);

        }


        // Создать ключ команды: вне его значения
        // будут выполняться, когда пользователь выбирает пункт меню
        using (RegistryKey cmdKey = Registry.ClassesRoot.CreateSubKey(string.Format(@"{0}\command", keyPath)))
        {
            // The command is stored verbatim. Explorer replaces "%1" in it with the clicked file's
            // path.
            cmdKey.SetValue(null, menuCommand);
        }
    }


    /// <summary>
    /// Находит и удаляет команды, созданные в вышеуказанной функции Register
    /// Код довольно самоочевиден
    /// </summary>
    /// <param name="fileType">Расширение или тип файла</param>
    /// <param name="shellKeyName">Имя ключа команды</param>
    public static void Unregister(string fileType, string shellKeyName)
    {
        if (fileType.StartsWith(@"."))
        {
            RegistryKey extKey = Registry.ClassesRoot.OpenSubKey(fileType);
            fileType = (string)extKey.GetValue("");
            extKey.Close();
        }
        string keyPath = string.Format(@"{0}\shell\{1}", fileType, shellKeyName);
        try
        {
            // Deleting the tree also removes the command subkey. Every failure is swallowed,
            // including access denied.
            Registry.ClassesRoot.DeleteSubKeyTree(keyPath);
        }
        catch (Exception)
        {
            // Not found? Don't worry, we are removing it anyway.
        }
    }

}
