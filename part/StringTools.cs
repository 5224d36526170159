using System;

/// <summary>
/// Работа со строками
/// </summary>
public static class StringTools
{
    /// <summary>
    /// Возвращает строку, включаюшую переданные в качестве параметров открывающийся и закрывающийся символы, либо без них (в зависимости от параметров).
    /// </summary>
    /// <param name="SearchString">Исходная строка.</param>
    /// <param name="StartChar">Открывающийся символ, отделяющий начало.</param>
    /// <param name="EndChar">Закрывающийся символ, отделяющий конец.</param>
    /// <param name="IncludeStartEndChar">Типа boolean - определяет необходимость включения в строку открывающихся и закрывающихся символов.</param>
    /// <returns>Найденный текст или пустая строка</returns>
    public static string ReturnTextBetweenChar(string SearchString, char StartChar, char EndChar, bool IncludeStartEndChar)
    {
        int start = 0;  // Определить начало
        int end = 0;
        string FResult = null;
        //First find the start char
        start = SearchString.IndexOf(StartChar);
        if ((start == -1))
        {
            // Start symbol not found
            return "";
        }
        // The end is searched after the start, so equal delimiters work: "a'b'c" with ' and '
        // gives "b".
        end = SearchString.IndexOf(EndChar, start + 1);
        if ((end == -1))
        {
            //End symbol not found. 
            return "";
        }
        if (IncludeStartEndChar == true)
        {
            // "x[ab]y" with [ and ] gives "[ab]" here and "ab" below. An adjacent "[]" gives ""
            // below, the same result as not found.
            FResult = SearchString.Substring(start, (end - start) + 1);
        }
        else
        {
            FResult = SearchString.Substring(start + 1, end - start - 1);
        }
        return FResult;
    }


}
