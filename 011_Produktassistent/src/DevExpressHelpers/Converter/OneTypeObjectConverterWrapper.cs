/*
 * Adapts a model converter to DevExpress's IOneTypeObjectConverter; Type, FromString and ToString
 * each forward unchanged to the wrapped instance.
 */
using System;
using DevExpress.Utils.Serializing.Helpers;
using Models.Common;

namespace DevExpressHelpers.Converter
{
    /// <summary>Lets the control serializer use a converter of the models (IOneTypeObjectConverterWrapper).</summary>
    public class OneTypeObjectConverterWrapper : IOneTypeObjectConverter
    {
        private readonly IOneTypeObjectConverterWrapper converter;

        public OneTypeObjectConverterWrapper(IOneTypeObjectConverterWrapper converter)
        {
            // Null is rejected here, so the forwarding members can call the converter without a
            // null check.
            this.converter = converter ?? throw new ArgumentNullException(nameof(converter));
        }

        public System.Type Type => converter.Type;

        public object FromString(string str) => converter.FromString(str);

        public string ToString(object obj) => converter.ToString(obj);
    }
}
