using System.Data;
using System.Data.Common;
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Storage;

namespace Adressen.cls;

/// <summary>Database calls the form makes that EF Core 3.1 does not offer.</summary>
public static class DatabaseFacadeExtensions
{
    /// <summary>The names of the tables in the file.</summary>
    public static List<string> GetTableNames(this DatabaseFacade database) =>
        database.SqlQueryRaw<string>("SELECT name FROM sqlite_master WHERE type = 'table'").ToList();

    /// <summary>
    /// Runs a query and returns the first column of every row as <typeparamref name="T"/> (as EF Core 7's
    /// SqlQueryRaw for scalar results). Parameters are <see cref="DbParameter"/>s or values, the latter
    /// named @p0, @p1, ... in the order given.
    /// </summary>
    public static IEnumerable<T> SqlQueryRaw<T>(this DatabaseFacade database, string sql, params object[] parameters)
    {
        var type = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);
        return database.SqlQueryRawRows(sql, parameters)
            .Select(row => row[0] == null ? default! : (T)Convert.ChangeType(row[0], type, System.Globalization.CultureInfo.InvariantCulture))
            .ToList();
    }

    /// <summary>Runs a query and returns every row as an array of its values (DBNull as null).</summary>
    internal static List<object?[]> SqlQueryRawRows(this DatabaseFacade database, string sql, params object[] parameters)
    {
        var connection = database.GetDbConnection();
        bool opened = connection.State != ConnectionState.Open;
        if (opened) connection.Open();
        try
        {
            using var command = connection.CreateCommand();
            command.CommandText = sql;
            command.Transaction = database.CurrentTransaction?.GetDbTransaction();
            for (int i = 0; i < parameters.Length; i++)
                command.Parameters.Add(parameters[i] as DbParameter ?? new SqliteParameter("@p" + i, parameters[i] ?? DBNull.Value));
            var result = new List<object?[]>();
            using var reader = command.ExecuteReader();
            while (reader.Read())
            {
                var row = new object?[reader.FieldCount];
                for (int i = 0; i < row.Length; i++) row[i] = reader.IsDBNull(i) ? null : reader.GetValue(i);
                result.Add(row);
            }
            return result;
        }
        finally
        {
            if (opened) connection.Close();
        }
    }
}
