// Stand-in for the sensor database API (Seldavik.Api.SensorDB): reads categories and sensors,
// described in the manager's language, from the database file through the VistaDB stand-in.
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using Seldavik.Api.SensorDB.Entities;
using VistaDB.Provider;

namespace Seldavik.Api.SensorDB
{
    public interface ISensorDB
    {
        List<Sensor> GetSensors();
        List<HierarchicalCategory> GetHierarchicalCategories();
    }

    public class SensorDBManager : ISensorDB
    {
        private const string NotTranslated = "[NOT TRANSLATED]";
        private readonly string _language;
        private readonly string _connectionString;

        public SensorDBManager(string language, string connectionString, string providerInvariantName)
        {
            if (!string.Equals(providerInvariantName, "System.Data.VistaDB5", StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException("Unknown provider " + providerInvariantName);
            }
            _language = language;
            _connectionString = connectionString;
            // the database must be there and hold the sensor tables
            Query("SELECT count(*) FROM sensor", r => 0);
        }

        public List<Sensor> GetSensors()
        {
            var categories = Categories().ToDictionary(c => c.Key, c => c.Value.Category);
            return Query("SELECT s.SensorID, s.CategoryID, coalesce(t.description, @NotTranslated), s.Unit, s.Factor, s.Offset FROM sensor s LEFT JOIN translation t ON t.TranslationID = s.TranslationID AND t.IsoCode = @IsoCode ORDER BY s.SensorID",
                r => new Sensor { Category = categories[r.GetInt64(1)], Description = r.GetString(2), Unit = r.GetString(3), Factor = r.GetDouble(4), Offset = r.GetDouble(5) });
        }

        /// <summary>
        /// The root categories, each with its sub-categories and sensors.
        /// </summary>
        public List<HierarchicalCategory> GetHierarchicalCategories()
        {
            var categories = Categories();
            foreach (var sensor in GetSensors())
            {
                categories[sensor.Category.Id].Sensors.Add(sensor);
            }
            foreach (var category in categories.Values.Where(c => c.Category.ParentId.HasValue))
            {
                categories[category.Category.ParentId.Value].HierarchicalCategoryChilds.Add(category);
            }
            return categories.Values.Where(c => !c.Category.ParentId.HasValue).ToList();
        }

        private Dictionary<long, HierarchicalCategory> Categories()
        {
            return Query("SELECT c.CategoryID, c.ParentCategoryID, coalesce(t.description, @NotTranslated) FROM category c LEFT JOIN translation t ON t.TranslationID = c.TranslationID AND t.IsoCode = @IsoCode ORDER BY c.CategoryID",
                r => new HierarchicalCategory { Category = new Category { Id = r.GetInt64(0), ParentId = r.IsDBNull(1) ? (long?)null : r.GetInt64(1), Description = r.GetString(2) } })
                .ToDictionary(c => c.Category.Id);
        }

        private List<T> Query<T>(string sql, Func<DbDataReader, T> read)
        {
            var result = new List<T>();
            using (var connection = VistaDBProviderFactory.Instance.CreateConnection())
            {
                connection.ConnectionString = _connectionString;
                connection.Open();
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = sql;
                    foreach (var parameter in new[] { new KeyValuePair<string, string>("@IsoCode", _language), new KeyValuePair<string, string>("@NotTranslated", NotTranslated) })
                    {
                        var p = command.CreateParameter();
                        p.ParameterName = parameter.Key;
                        p.Value = parameter.Value;
                        command.Parameters.Add(p);
                    }
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(read(reader));
                        }
                    }
                }
            }
            return result;
        }
    }
}

namespace Seldavik.Api.SensorDB.Entities
{
    public class Category
    {
        public long Id { get; set; }
        public long? ParentId { get; set; }
        public string Description { get; set; }
    }

    public class Sensor
    {
        public string Description { get; set; }
        public Category Category { get; set; }
        public string Unit { get; set; }
        public double Factor { get; set; } = 1;
        public double Offset { get; set; }
    }

    public class HierarchicalCategory
    {
        public Category Category { get; set; }
        public List<HierarchicalCategory> HierarchicalCategoryChilds { get; } = new List<HierarchicalCategory>();
        public List<Sensor> Sensors { get; } = new List<Sensor>();
    }
}
