// Stand-in for DNN's data layer: CBO fills objects from a data reader, matching result columns to
// properties by name (case-insensitive, as the repositories of Data/DataContext.cs do), then closes
// the reader.
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DotNetNuke.Data.PetaPoco;

namespace DotNetNuke.Common.Utilities
{
    public partial class CBO
    {
        public static List<T> FillCollection<T>(IDataReader dr)
        {
            using (dr) return PocoMap.Fill<T>(dr);
        }

        /// <summary>The first row, or null (default) when there is none.</summary>
        public static T FillObject<T>(IDataReader dr)
        {
            using (dr) return PocoMap.Fill<T>(dr).FirstOrDefault();
        }
    }
}
