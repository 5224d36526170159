using System.Data.OleDb;
using System.Data;
using System.Data.Odbc;

public static class DatatableFuncs
{
    public enum SortMethod : int
    {
        Ascending,
        Descending,
    }

    /// <summary>
    /// Отсортировать таблицу по порядку значений в определённом поле
    /// </summary>
    public static DataTable AlphabeticSort(DataTable dtTable, string ColumnName, SortMethod sortOrder)
    {
        string order = "";
        string SortString = "{0} {1}";
        // Any value outside the two enum members leaves order empty, and an empty order sorts
        // ascending.
        switch (sortOrder)
        {
            case SortMethod.Ascending:
                order = "ASC";
                break;
            case SortMethod.Descending:
                order = "DESC";
                break;
        }

        // ("Name", Descending) gives the sort "Name DESC". The rows come back in a new table, in the
        // sorted order.
        dtTable.DefaultView.Sort = string.Format(SortString, ColumnName, order);
        dtTable = dtTable.DefaultView.ToTable();
        return dtTable;
    }
}
