using System;
using System.Text.RegularExpressions;
using System.Collections.Generic;

/// <summary>
/// Класс для работы с регулярными выраженями
/// </summary>
public static class RegExp
{
    /// <summary>
    /// Проверка соответствуют ли исходная строка паттерну
    /// </summary>
    /// <param name="Test">Исходная строка</param>
    /// <param name="Pattern">паттерн рег. выражения</param>
    /// <returns>TRUE - соответствует, FALSE - не соответствует</returns>
    public static bool StringRegExpTest(string Test, string Pattern)
    {
        var FResult = false;
        // Constructing the Regex throws ArgumentException for an invalid pattern, and Match throws
        // ArgumentNullException when Test is null.
        var myRegex = new Regex(Pattern);
        var m = myRegex.Match(Test);
        // проверить успешно ли найдено совпадения
        if ((m.Success))
        {
            // The match position goes to the console as a side effect, and only when a match is
            // found.
            Console.WriteLine("Found match at position " + m.Index.ToString());
            FResult = true;
        }
        return FResult;
    }


    /// <summary>
    /// Заменить исходную строку паттерну(с помощью регулярного выражения)
    /// </summary>
    /// <param name="Test">исходная строка</param>
    /// <param name="SearchPattern">паттерн регулярного выражения поиска и замены</param>
    /// <param name="Replace">заменяемый текст в исходной строке</param>
    /// <returns>Отфильтрованный текст</returns>
    public static string StringRegExpReplace(string Test, string SearchPattern, string Replace, int Flag)
    {
        // Every non-overlapping match is replaced, and the replacement text may refer to groups as
        // $1, $2 and so on.
        return Regex.Replace(Test, SearchPattern, Replace);
    }


    /// <summary>
    /// Вернуть значения соответствующие паттерну
    /// </summary>
    /// <param name="Test">исходная строка</param>
    /// <param name="Pattern">паттерн регулярного выражения</param>
    /// <returns>список значений соответствующий паттерну</returns>
    public static List<string> StringRegExpReturnList(string Test, string Pattern)
    {
        var myRegex = new Regex(Pattern);
        List<string> FResult = new List<string>();
        // найти все совпадения
        MatchCollection m = myRegex.Matches(Test);
        // With no match the list comes back empty. Matches are collected left to right and never
        // overlap.
        for (int j = 0;
            j <= m.Count - 1;
            j++)
            FResult.Add(m[j].Value);
        return FResult;
    }


    /// <summary>
    /// Вернуть строку соответствующую паттерну
    /// </summary>
    /// <param name="Test">Исходная строка</param>
    /// <param name="Pattern">паттерн регулярного выражения</param>
    /// <returns>строка полностью соответствующая паттерну</returns>
    public static string StringRegExpReturnString(string Test, string Pattern)
    {
        string FResult;
        var myRegex = new Regex(Pattern);
        var m = myRegex.Match(Test);
        // проверить успешно ли найдено совпадения
        FResult = "";
        if ((m.Success))
        {
            Console.WriteLine("Found match at position " + m.Index.ToString());
            FResult = m.Value;
        }
        return FResult;
    }


    /// <summary>
    /// Вернуть группу значений соответствующих паттерну
    /// </summary>
    /// <param name="Test">Исходная строка</param>
    /// <param name="Pattern">паттерн регулярного выражения</param>
    /// <param name="Group">номер группы</param>
    /// <returns>значение попавшее в выделенную группу в паттерне</returns>
    public static string StringRegExpReturnGroupValue(string Test, string Pattern, int Group)
    {
        string FResult = string.Empty;
        var myRegex = new Regex(Pattern);
        Match m = myRegex.Match(Test);
        if ((m.Success))
        {
            // Group 0 is the whole match. A group number the pattern doesn't define yields an
            // empty string instead of throwing.
            FResult = m.Groups[Group].Value;
        }
        return FResult;
    }
}
