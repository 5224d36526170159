using System;
using System.Data.OleDb;
using System.Data;
using System.Data.Odbc;

public static class MDB
{
    /// <summary>
    /// Функция получения таблицы из файла MDB указанной таблицы, при этом если таблица указана в запросе, то повторений в одной и той же таблице быть не должно.
    /// </summary>
    /// <param name="Filepath">Путь к файлу MDB</param>
    /// <param name="TableName">Имя таблицы</param>
    /// <returns>возвращает таблицу</returns>
    public static DataTable MDBtoDatatable(string Filepath, string TableName)
    {
        // The Jet 4.0 OLE DB provider is only available to 32-bit processes, so an AnyCPU build
        // running as 64-bit cannot open the file.
        OleDbConnection connection = new OleDbConnection("Provider=Microsoft.Jet.oleDb.4.0;Data Source=" + Filepath);
        // The brackets allow spaces in the table name, and doubling "]" keeps the name from
        // closing the bracket early.
        OleDbDataAdapter da = new OleDbDataAdapter("SELECT * FROM [" + (TableName ?? "").Replace("]", "]]") + "]", connection);
        DataTable dt = new DataTable(TableName);
        // Fill opens the closed connection itself and closes it again afterwards.
        da.Fill(dt);
        return dt;
    }
}
