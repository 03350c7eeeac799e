namespace SubnotatioModel
{
using System;
using System.Data;
using System.Data.Entity;
using MySql.Data.MySqlClient;

#region SubnotatioDBEntitiesContext

/// <summary>
/// The Subnotatio database, reached through the connection string named SubnotatioDBEntitiesContext
/// in the caller's config. Entity Framework creates the schema from the entities when it is missing.
/// </summary>
[DbConfigurationType(typeof(MySql.Data.Entity.MySqlEFConfiguration))]
public class SubnotatioDBEntitiesContext : DbContext
{
    public SubnotatioDBEntitiesContext() : base("name=SubnotatioDBEntitiesContext") { }

    public DbSet<Documento> Documento { get; set; }
    public DbSet<Pagina> Pagina { get; set; }
    public DbSet<Configuracion> Configuracion { get; set; }
    public DbSet<Log> Log { get; set; }

    /// <summary>Stores one log row, dated now, and saves the context.</summary>
    public static void GrabaLog(SubnotatioDBEntitiesContext ctx, int documentoId, string texto, string nombre, string enCalidadDe, string resultado)
    {
        ctx.Log.Add(new Log
        {
            DocumentoId = documentoId,
            Fecha = DateTime.Now,
            Texto = texto,
            Nombre = nombre,
            EnCalidadDe = enCalidadDe,
            Resultado = resultado
        });
        ctx.SaveChanges();
    }
}

/// <summary>
/// MySql.Data 6.9 cannot read MariaDB 10.10+'s SHOW COLLATION (rows with no ID, the charset
/// utf8mb3); named in the connection string as CommandInterceptors, this answers it from
/// information_schema without those rows, reporting utf8mb3 as utf8.
/// </summary>
public class MariaDbCollations : BaseCommandInterceptor
{
    public override bool ExecuteReader(string sql, CommandBehavior behavior, ref MySqlDataReader returnValue)
    {
        if (!string.Equals(sql.Trim(), "SHOW COLLATION", StringComparison.OrdinalIgnoreCase))
            return false;
        var command = new MySqlCommand("SELECT COLLATION_NAME AS `Collation`, REPLACE(CHARACTER_SET_NAME, 'utf8mb3', 'utf8') AS `Charset`, ID AS `Id`, IS_DEFAULT AS `Default`, IS_COMPILED AS `Compiled`, SORTLEN AS `Sortlen` FROM information_schema.COLLATIONS WHERE ID IS NOT NULL", ActiveConnection);
        returnValue = command.ExecuteReader(behavior);
        return true;
    }
}

#endregion
}
