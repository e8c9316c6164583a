/*
 * Page of StoresGet results, with the same page, count, total and items layout as the order and
 * parcel listings. Members missing from the JSON stay null, Items included.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace IO.Swagger.Model
{
    /// <summary>
    /// A page of stores
    /// </summary>
    [DataContract]
    public partial class StoreListing
    {
        [DataMember(Name = "page", EmitDefaultValue = false)]
        public int? Page { get; set; }

        [DataMember(Name = "count", EmitDefaultValue = false)]
        public int? Count { get; set; }

        [DataMember(Name = "total", EmitDefaultValue = false)]
        public int? Total { get; set; }

        [DataMember(Name = "items", EmitDefaultValue = false)]
        public List<Store> Items { get; set; }
    }
}
