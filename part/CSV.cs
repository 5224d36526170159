using System;
using System.Collections.Generic;
using System.IO;
using System.Data;

/// <summary>
/// Класс для работы с CSV файлами
/// </summary>
public static class CSV
{
    /// <summary>
    /// Тип значения
    /// </summary>
    public enum enumObjectType : int
    {
        StrType,
        IntType,
        DblType,
    }


    /// <summary>
    /// Получить значения из CSV-файла
    /// </summary>
    /// <param name="strm">Файловый поток</param>
    /// <returns>DataTable</returns>
    public static DataTable PopulateDataTableFromUploadedFile(Stream strm, bool FirstRowHeader)
    {
        StreamReader csvreader = new StreamReader(strm);
        //создаем пустую таблицу
        DataTable dt = new DataTable();
        //Объявляем строку
        string inputLine = string.Empty;
        // текущая строка в CSV файле
        int row = 0;
        // Кол-во колонок 
        int HeaderColumnCount = 0;
        // Определяет в какой строке находятся заголовки
        int HeaderRowPosition = -1; 
        // A line starting with "#" is skipped wherever it appears. The first other line fixes the
        // starting columns, and an empty stream gives a table with no columns.
        while ((inputLine = csvreader.ReadLine()) != null)
        {
            if (HeaderRowPosition == -1)
            {
                if (!(inputLine.StartsWith("#")))
                {
                    // When FirstRowHeader is false, columns are named Column-1, Column-2 and so
                    // on, and the same first line is also added as data.
                    dt = CreateDataTableForCSVData(inputLine, ref HeaderColumnCount, FirstRowHeader);
                    if (FirstRowHeader == false)
                        AddDataRowToTable(inputLine, dt, ref HeaderColumnCount);
                    // HeaderRowPosition only serves as a flag that the columns already exist.
                    HeaderRowPosition = row;
                }
            }
            else
            {
                if (!(inputLine.StartsWith("#")))
                    AddDataRowToTable(inputLine, dt, ref HeaderColumnCount);
            }
            row += 1;
        }
        return dt;
    }



    /// <summary>
    /// Получить значения из CSV-файла
    /// </summary>
    /// <param name="filename">Имя CSV-файла</param>
    /// <returns>DataTable</returns>
    public static DataTable PopulateDataTableFromUploadedFile(string filename, bool FirstRowHeader)
    {
        using (FileStream fs = File.OpenRead(filename))
        {
            return PopulateDataTableFromUploadedFile(fs, FirstRowHeader);
        }
    }


    /// <summary>
    /// Создать таблицу из первых данных
    /// </summary>
    /// <param name="strLine">строка из CSV файла</param>
    /// <returns>таблица</returns>
    private static DataTable CreateDataTableForCSVData(string strLine, ref int HeaderColumnCount, bool FirstRowHeader)
    {
        DataTable dt = new DataTable("CSVTable");
        string[] header = CsvSplit(strLine); //Разбиваем строку текста на массив
        HeaderColumnCount = header.Length; // Запоминаем кол-во колонок
        //Counter
        int colPosition = 1;
        //просматриваем каждый столбец в первой строке
        foreach (string h in header)
        {
            if (FirstRowHeader == false)
            {
                // Создаем безымянные колонки
                string hd = string.Format("Column-{0}", colPosition); //Формируем имя колонки
                dt.Columns.Add(hd, typeof(System.String));
            }
            else
            {
                // для) именованных колонок новый столбец из первой строки 
                string hd = h; // Формируем имя колонки из переменной стоки
                // Header names are used untrimmed. A repeated name makes Columns.Add throw
                // DuplicateNameException.
                dt.Columns.Add(hd, typeof(System.String));
            }
            colPosition += 1;
        }
        return dt;
    }


    /// <summary>
    /// Додать строку в таблицу
    /// </summary>
    /// <param name="strCSVLine">Строка из CSV</param>
    /// <param name="dt">Таблица, в которую добавляется строка</param>
    /// <returns>строка dt в виде массива</returns>
    private static DataRow AddDataRowToTable(string strCSVLine, DataTable dt, ref int HeaderColumnCount)
    {
        string[] col = CsvSplit(strCSVLine); //Разбиваем строку текста на массив
        int ColumnCount = col.Length;
        // Если кол-во колонок в строке превышает кол-во колонок в заголовке
        if (ColumnCount > HeaderColumnCount)
        {
            // Узнать разницу
            int ColumnDelta = ColumnCount - HeaderColumnCount;
            // A row wider than the table adds columns. For example, a 3-column table meeting a
            // 5-field row gets Column-4 and Column-5, and earlier rows hold DBNull in them.
            // HeaderColumnCount is passed by ref, so later rows are compared with the new width.
            int ColumnCounter = 0;
            for (ColumnCounter = 0; (ColumnCounter <= (ColumnDelta - 1)); ColumnCounter += 1)
            {
                // Узнать название новой колонок
                string hd = string.Format("Column-{0}", HeaderColumnCount + ColumnCounter + 1); //Формируем имя колонки
                dt.Columns.Add(hd, typeof(System.String));
            }
            HeaderColumnCount = ColumnCount;
        }
        //Ссчетчик колонок
        int colPosition = 0;
        // A row with fewer fields than the table leaves its remaining cells as DBNull.
        DataRow dr = dt.NewRow(); //Создать пустую строку
        //проходим колонки в текущей строке
        foreach (string c in col)
        {
            // Field values are trimmed, unlike header names.
            dr[colPosition] = c.Trim(); //Вписываем в строку значения
            colPosition += 1; // Переходим к следующей колонке
        }
        // Добавляем строку в таблицу
        dt.Rows.Add(dr);
        return dr;
    }


    /// <summary>
    /// Разбиваем строку из CSV файла в массив по запятым
    /// </summary>
    /// <param name="line">строк из CSV файла</param>
    /// <returns>массив разделённый по запятым</returns>
    public static string[] CsvSplit(string line)
    {
        // Every comma outside double quotes starts a new field, and a quoted field loses its quotes:
        // 1,"Smith, John" gives "1" and "Smith, John". An empty line yields one empty field and
        // therefore a row with one empty cell.
        string[] Array = line.Split(',');
        //Массив разделённый запятыми
        List<string> FResult = new List<string>();
        // Флаг - элемент в кавычках или нет
        bool bQuoted = false;
        //Строка содержащая тоько текст между кавычек (если это колонка) или строку текста (если не колонка)
        string StrTemp = "";
        // проходим по массиву элементов
        for (int i = 0; i <= Array.Length - 1; i++)
        {
            if ((bQuoted == false) && Array[i].StartsWith("\""))
            {
                bQuoted = true;
                StrTemp = "";
                Array[i] = Array[i].Substring(1);
            }
            if ((bQuoted == true))
            {
                if (Array[i].EndsWith("\""))
                {
                    FResult.Add(StrTemp + Array[i].Substring(0, Array[i].Length - 1));
                    bQuoted = false;
                }
                else
                    StrTemp += Array[i] + ","; //Формируем целиковую строку внутри кавычек , включая ранее разбитые запятыми элементы
            }
            else
            {
                FResult.Add(Array[i]);
            }
        }
        // A quote that is never closed keeps the rest of the line as one field.
        if (bQuoted == true)
            FResult.Add(StrTemp.Substring(0, StrTemp.Length - 1));
        return FResult.ToArray();
    }


    /// <summary>
    /// Конвертировать CSV в массив
    /// </summary>
    /// <param name="filename">полный путь к файлу</param>
    /// <returns>массив</returns>
    public static string[,] ConvertCSVTo2DArray(string filename, bool FirstRowHeader)
    {
        DataTable datatable = null;
        using (FileStream fs = System.IO.File.OpenRead(filename))
        {
            datatable = PopulateDataTableFromUploadedFile(fs, FirstRowHeader);
        }
        // When FirstRowHeader is true the header line is not in the array, so the array's first
        // dimension is the data row count.
        string[,] aOut = new string[datatable.Rows.Count, datatable.Columns.Count];
        for (int i = 0; i <= datatable.Rows.Count - 1; i++)
        {
            for (int j = 0; j <= datatable.Columns.Count - 1; j++)
            {
                // Cells left unfilled by a short row hold DBNull, which becomes "".
                aOut[i, j] = Convert.ToString(datatable.Rows[i].ItemArray[j]);
            }
        }
        return aOut;
    }

    public static string DatatableHeadertoString(DataTable dt)
    {
        string FResult = "";
        int i = 0;
        for (i = 0; i <= dt.Columns.Count - 1; i++)
            FResult += dt.Columns[i].ColumnName + ",";
        // Columns A, B, C give "A,B,C". Names are not quoted, and TrimEnd also strips commas that
        // end the last name.
        FResult = FResult.TrimEnd(',');
        return FResult;
    }

    public static string DataRowtoString(DataRow dr)
    {
        string FResult = "";
        int i = 0;
        for (i = 0; i <= dr.Table.Columns.Count - 1; i++)
        {
            FResult += dr.ItemArray[i].ToString() + ",";
        }
        // Only the comma after the last value is cut, so the values "1", "", "" produce "1,,".
        FResult = FResult.Substring(0, Math.Max(0, FResult.Length - 1));
        return FResult;
    }
}
